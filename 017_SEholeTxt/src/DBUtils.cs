/*
 * Reads thread and pipe-thread tables from a SQLite `.sldedb` file or an `.mdb` file named on the
 * command line. It sorts each row into inch or metric and writes the rows to a text file in the
 * temp folder, using semicolon-and-tab separated fields. TxtToXlsxConv then turns that text into a
 * spreadsheet in the folder given by the user. Main opens the connection and runs the hole pass
 * first (pipe_flag 0, which creates or overwrites the text file), then the pipe pass (pipe_flag 1,
 * which appends). Each pass queries tables, loads rows into an ArrayList of GridRow or
 * taperedPipe, sorts it and calls writeTextFile, which wraps the output in Begin/End marker lines.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.IO;
using System.Globalization;
using System.Data.OleDb;
using System.Data.SQLite;
using System.Collections;

namespace SEholeTxt
{
    /// <summary>
    /// Static helpers with no fields. Every value is passed between methods as a parameter, so the
    /// only state shared between the hole pass and the pipe pass is the text file on disk.
    /// </summary>
    class DBUtils
    {
        /// <summary>
        /// Returns an open SQLite connection to the file at strDBPath. If opening throws, it prints
        /// a message and returns null, so callers get null instead of an exception.
        /// </summary>
        public static SQLiteConnection OpenDataBase(string strDBPath)
        {
            SQLiteConnection m_conn = new SQLiteConnection("Data Source=" + strDBPath);
            try
            {
                m_conn = new SQLiteConnection("Data Source=" + strDBPath);
                // Open sits inside the try so that a missing or unreadable file becomes a null
                // return instead of an exception.
                m_conn.Open();
            }
            catch (Exception e) //Couldn't Open DataBase
            {
                m_conn = null;
                Console.WriteLine("Failed to open DataBase");
            }
            return m_conn;
        }

        /// <summary>
        /// Same contract as OpenDataBase but for an `.mdb` file through OLE DB. It returns the open
        /// connection, or null when creating or opening it throws, and prints nothing on failure.
        /// </summary>
        public static OleDbConnection OpenMDBDataBase(string strDBPath)
        {
            string connString = @"Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + strDBPath;
            OleDbConnection oleDbconnection = null;
            try
            {
                 // Create the connection object
               oleDbconnection= new OleDbConnection(connString);
               oleDbconnection.Open();
            }

            catch (Exception e) //Couldn't Open MDB DataBase
            {
                // A null return is the only failure signal the caller gets.
                oleDbconnection = null;
            }
            return oleDbconnection;
        }

        /// <summary>
        /// Turns a value into a single-quoted SQL string literal by doubling each embedded single
        /// quote and then wrapping the result. Example: ab'c becomes 'ab''c'.
        /// </summary>
        public static string StringCoats(string strString)
        {
            strString = strString.Replace("'", "''");
            strString = "'" + strString + "'";
            return strString;
        }

        /// <summary>
        /// Returns a reader over every row and column of the named SQLite table. It returns null
        /// for an empty name, or when building or running the query throws, for instance because
        /// the table does not exist. Callers treat null as "table missing". The reader is handed to
        /// the caller, which owns it from then on.
        /// </summary>
        public static SQLiteDataReader QueryIDName(SQLiteConnection connDB, string strTableName)
        {
            SQLiteDataReader datareader = null;
            try
            {
                string strSQL = "";
                if (strTableName != "")
                {
                    // The name is written as a double-quoted identifier with embedded double
                    // quotes doubled, so A"B becomes "A""B" and is matched as one identifier.
                    strSQL = "SELECT * FROM \"" + strTableName.Replace("\"", "\"\"") + "\"";
                }
                else
                {
                    // An empty name returns null before any command is built, so an empty name and
                    // a missing table look the same to the caller.
                    return null;
                }

                SQLiteCommand query = new SQLiteCommand(strSQL, connDB);
                datareader = query.ExecuteReader();
            }
            catch (Exception ex)
            {
                Console.WriteLine("Failed to fetch data from database.");
                datareader = null;
            }
            return datareader;
        }

        /// <summary>
        /// OLE DB counterpart of QueryIDName, with the same null-on-empty-or-failure contract. The
        /// reader is returned to the caller.
        /// </summary>
        public static OleDbDataReader MDBQueryIDName(OleDbConnection connDB, string strTableName)
        {
            OleDbDataReader datareader = null;
            try
            {
                string strSQL = "";
                if (strTableName != "")
                {
                    // The name is bracket-quoted, and any closing bracket is removed rather than
                    // escaped. Example: AB]C becomes [ABC].
                    strSQL = "SELECT * FROM [" + strTableName.Replace("]", "") + "]";
                }   
                else
                {
                    return null;
                }
                OleDbCommand cmd = new OleDbCommand(strSQL, connDB);
                datareader = cmd.ExecuteReader();
            }
            catch (Exception ex)
            {
                Console.WriteLine("Failed to fetch data from database.");
                datareader = null;
            }
            return datareader;
        }
        /// <summary>
        /// Loads all remaining rows of the reader into a DataTable and stores its row and column
        /// counts in info. This consumes the reader's rows, so the reader cannot be read again
        /// afterwards.
        /// </summary>
        public static void getTableInfo(ref currentTableInfo info, ref SQLiteDataReader dataReader)
        {
            DataTable table = new DataTable();
            table.Load(dataReader);
            info.m_total_rows = table.Rows.Count;
            info.m_total_columns = table.Columns.Count;
        }

        /// <summary>
        /// Each argument is checked in order until "/?". One containing ".sldedb" or ".mdb" sets
        /// the database file. One containing a backslash but neither extension sets the output
        /// folder. The last argument is always taken as the standard name, which becomes the table
        /// prefix. Example: `a.sldedb C:\out\ DIN` gives database a.sldedb, folder C:\out\ and
        /// standard DIN. A single space in dbfile and storeTabName, and an empty folder, mean "not
        /// given".
        /// </summary>
        static void Main(string[] args)
        {
             string dbfile = " ";
            // Temporary text file shared by the hole and pipe passes. It is deleted only after the
            // spreadsheet conversion returns normally.
            String out_file_path = Path.GetTempPath() + "holes.txt";
            var storeTabName = " ";
            string newExcelFile = "";
            string xlox_copy_path = "";
            int helpflag = 0;
            // Arguments after "/?" are never examined, because the loop breaks as soon as it sees
            // one.
            for (int i = 0; i != args.Length; i++)
            {
                if (args[i] != "/?")
                {
                    if ((args[i].Contains(".sldedb")) || (args[i].Contains(".mdb")))
                    {
                        // A later matching argument replaces an earlier one, for both the database
                        // file and the folder.
                        dbfile = args[i];
                    }
                    // Any argument containing a backslash is taken as the folder. An argument
                    // naming a .sldedb or .mdb file is kept out.
                    if (((args[i].EndsWith("\\")) || (args[i].Contains("\\"))) && (!args[i].Contains(".sldedb")) && ((args[i].EndsWith("\\")) || (args[i].Contains("\\"))) && (!args[i].Contains(".mdb")))
                    {
                        xlox_copy_path = args[i];
                    }
                    // This runs for the last argument even when it was also taken as the database
                    // file or folder above.
                    if (i == args.Length - 1)
                    {
                        storeTabName = args[i];
                    }
                }
                else
                {
                    helpflag = 1;
                    break;
                }
            }

            // If any of the three values is still at its "not given" marker, help is shown instead
            // of running.
            if ((dbfile == " ") || (storeTabName == " ") || (xlox_copy_path == ""))
            {
                Console.WriteLine("Please enter correct arguments ");
                helpflag = 1;
            }

            // A folder that does not exist also sets the help flag. An empty path counts as not
            // existing.
            getExcelPathExist(ref xlox_copy_path, ref helpflag); //checking whether provided path for excel copy exist or not

            // The check ignores case, so "GB" and "gb" both end the program here. This happens
            // before the help check, and the final ReadKey is skipped.
            if (storeTabName.ToLower() == "gb")
            {
                Console.WriteLine("GB standard is not supported");
                return;
            }

            if (helpflag == 1)
            {
                // Help text comes from the project resource and replaces any processing.
                Console.WriteLine(SEholeTxt.Resource1.HelpString);
            }
            //for sldedb file
            else if (dbfile.Contains(".sldedb"))
            {
                // Holes must be written before pipes, because the hole pass creates or overwrites
                // the text file and the pipe pass appends to it. The current culture name is
                // passed along so that hole numbers are formatted for this machine.
                try
                {
                    SQLiteConnection conn = OpenDataBase(dbfile);
                    string strCultureName = System.Globalization.CultureInfo.CurrentCulture.Name;
                    populateTableHole(conn, storeTabName, 0, out_file_path, strCultureName); // For Holes

                    populateTablePipes(conn, storeTabName, 1, out_file_path, strCultureName); // For Pipes
                    newExcelFile = Path.GetFileNameWithoutExtension(dbfile);
                    // The converter receives the text file path, the raw arguments, the standard
                    // name, the output folder and the database file's base name, all passed by
                    // reference.
                    TxtToXlsxConv.ConvertHolestxtToXlsxFile(ref out_file_path, args, ref storeTabName, ref xlox_copy_path, ref newExcelFile);
                    // Any exception in opening, either pass, or the conversion lands in the catch
                    // below with the same message. In that case the delete is skipped and the temp
                    // file stays.
                    File.Delete(out_file_path);
                    Console.WriteLine("Completed Successfully");
                }
                catch (Exception e)
                {
                    Console.WriteLine("Failed to open database.");
                }
            }
            //for mdb file
            else if (dbfile.Contains(".mdb"))
            {
                // Opening sits outside the try here. OpenMDBDataBase catches its own errors and
                // returns null.
                OleDbConnection conn = OpenMDBDataBase(dbfile);
                try
                {
                    string strCultureName = System.Globalization.CultureInfo.CurrentCulture.Name;
                    populateMDBTableHole(conn, storeTabName, 0, out_file_path, strCultureName); // For Holes

                    populateMDBTablePipes(conn, storeTabName, 1, out_file_path, strCultureName); // For Pipes
                    newExcelFile = Path.GetFileNameWithoutExtension(dbfile);
                    TxtToXlsxConv.ConvertHolestxtToXlsxFile(ref out_file_path, args, ref storeTabName, ref xlox_copy_path, ref newExcelFile);
                    File.Delete(out_file_path);
                    Console.WriteLine("Completed Successfully");
                }
                catch (Exception e)
                {
                    Console.WriteLine("Failed to open database.");
                }
            }
            // Waits for a key before exiting on every path except the GB return above.
            Console.ReadKey();
        }

        /// <summary>
        /// Sets helpflag to 1 when the folder does not exist and never clears it. excelPath is only
        /// read, not changed.
        /// </summary>
        public static void getExcelPathExist(ref string excelPath, ref int helpflag)
        {
            if (!Directory.Exists(excelPath))
            {
                helpflag = 1;
            }
        }
        /// <summary>
        /// Prints the not-found message with the given name in the middle. Callers pass the full
        /// table name, such as DIN_DATA_THRD.
        /// </summary>
        public static void printTableNotExist(string temp)
        {
            Console.WriteLine("Please enter the correct Database name ");
            Console.Write(temp);
            Console.WriteLine(" Table does not exist");
        }
        /// <summary>
        /// Turns each row of a pipe-thread table into a taperedPipe and adds it to arrayList. The
        /// family comes from SERIES. NPSM is inch straight, G/Rp/Rd are metric straight, NPT is
        /// inch tapered and Rc is metric tapered. Rows with any other family, or an empty one, are
        /// read but not added. Numeric text must use '.' as the decimal mark. An empty or
        /// non-numeric value throws FormatException, which ends the whole run in Main's catch.
        /// </summary>
        public static void loadPipeData(ref SQLiteDataReader dataReader, ref ArrayList arrayList)
        {
            String[] straight_pipes = { "NPSM" };
            String[] metric_str_pipes = { "G", "Rp", "Rd" };
            String[] in_Tapered_pipes = { "NPT" };
            String[] met_Tapered_pipes = { "Rc" };
            if (dataReader.HasRows)
            {
                while (dataReader.Read())
                {
                    double thrd_height;
                    double pitch_real;
                    string thrd_family;
                    taperedPipe pipes = new taperedPipe();
                    thrd_family = dataReader["SERIES"].ToString();
                    pipes.m_thrd_family = thrd_family.ToString();
                    // An empty SERIES is treated as family G when THD_DESC starts with "G", so
                    // such rows are not skipped.
                    if (thrd_family == "" && dataReader["THD_DESC"].ToString().StartsWith("G"))
                    {
                        thrd_family = "G";
                        pipes.m_thrd_family = thrd_family;
                    }
                    if (thrd_family != "")
                    {
                        // The four lookups run independently, but the lists have no family in
                        // common. A recognised family therefore sets exactly one unit flag and
                        // exactly one shape flag.
                        for (int j = 0; j < straight_pipes.Length; j++)
                            if (thrd_family == straight_pipes[j])
                            {
                                pipes.m_inch_flag = 1;
                                pipes.m_straight_pipe = 1;
                                break;
                            }
                        for (int j = 0; j < in_Tapered_pipes.Length; j++)
                            if (thrd_family == in_Tapered_pipes[j])
                            {
                                pipes.m_inch_flag = 1;
                                pipes.m_tapered_pipe = 1;
                                break;
                            }


                        for (int j = 0; j < metric_str_pipes.Length; j++)
                            if (thrd_family == metric_str_pipes[j])
                            {
                                pipes.m_metric_flag = 1;
                                pipes.m_straight_pipe = 1;
                                break;
                            }
                        for (int j = 0; j < met_Tapered_pipes.Length; j++)
                            if (thrd_family == met_Tapered_pipes[j])
                            {
                                pipes.m_metric_flag = 1;
                                pipes.m_tapered_pipe = 1;
                                break;
                            }
                        // Straight is tested first. Straight rows fill the nominal and minor
                        // diameters and the description, and leave the tapered fields unset.
                        if (pipes.m_straight_pipe == 1)
                        {
                            pipes.m_nominal_dia = Convert.ToDouble(dataReader["THD_DIA"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_internal_minori_diam = Convert.ToDouble(dataReader["THD_MINORI"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_external_minor_diameter = Convert.ToDouble(dataReader["THD_MINOR"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_thread_types = dataReader["THD_DESC"].ToString();
                            arrayList.Add(pipes);
                        }
                        else if (pipes.m_tapered_pipe == 1)
                        {

                            pipes.m_out_pipe_dia = Convert.ToDouble(dataReader["DIAMETER"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_nominal_dia = pipes.m_out_pipe_dia;
                            // PITCH_DIA is converted from the column object itself. A numeric
                            // value is used as is, and a string value is parsed with the invariant
                            // culture.
                            pitch_real = Convert.ToDouble(dataReader["PITCH_DIA"], CultureInfo.InvariantCulture);
                            // Thread height is the outside diameter minus the pitch diameter.
                            // Example: DIAMETER 0.84 and PITCH_DIA 0.77125 give 0.06875 after the
                            // rounding below.
                            thrd_height = pipes.m_nominal_dia - pitch_real;
                            pipes.m_ext_thd = Convert.ToDouble(dataReader["THD_LENGTH"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_inside_dia = Convert.ToDouble(dataReader["TAP_DRILL"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_int_thrds = Convert.ToDouble(dataReader["THD_DEPTH"].ToString(), CultureInfo.InvariantCulture);
                            // Rounds the height to five decimal places. The round trip through an
                            // invariant string gives back that rounded value.
                            pipes.m_thd_hgt = Convert.ToDouble(Math.Round(thrd_height, 5).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
                            // Label built from SIZE and family, for example "1/2 NPT". Internal
                            // and external labels are identical.
                            pipes.m_thrd_external = dataReader["SIZE"].ToString() + " " + thrd_family;
                            pipes.m_thrd_internal = pipes.m_thrd_external;
           
                            arrayList.Add(pipes);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// OLE DB copy of loadPipeData with the same families, columns, skipping rules and
        /// thread-height rule. A change to one should be mirrored in the other.
        /// </summary>
        public static void loadMDBPipeData(ref OleDbDataReader dataReader, ref ArrayList arrayList)
        {
            String[] straight_pipes = { "NPSM" };
            String[] metric_str_pipes = { "G", "Rp", "Rd" };
            String[] in_Tapered_pipes = { "NPT" };
            String[] met_Tapered_pipes = { "Rc" };
            if (dataReader.HasRows)
            {
                while (dataReader.Read())
                {
                    double thrd_height;
                    double pitch_real;
                    string thrd_family;
                    taperedPipe pipes = new taperedPipe();
                    thrd_family = dataReader["SERIES"].ToString();
                    pipes.m_thrd_family = thrd_family.ToString();
                    if (thrd_family == "" && dataReader["THD_DESC"].ToString().StartsWith("G"))
                    {
                        thrd_family = "G";
                        pipes.m_thrd_family = thrd_family;
                    }
                    if (thrd_family != "")
                    {
                        for (int j = 0; j < straight_pipes.Length; j++)
                            if (thrd_family == straight_pipes[j])
                            {
                                pipes.m_inch_flag = 1;
                                pipes.m_straight_pipe = 1;
                                break;
                            }
                        for (int j = 0; j < in_Tapered_pipes.Length; j++)
                            if (thrd_family == in_Tapered_pipes[j])
                            {
                                pipes.m_inch_flag = 1;
                                pipes.m_tapered_pipe = 1;
                                break;
                            }


                        for (int j = 0; j < metric_str_pipes.Length; j++)
                            if (thrd_family == metric_str_pipes[j])
                            {
                                pipes.m_metric_flag = 1;
                                pipes.m_straight_pipe = 1;
                                break;
                            }
                        for (int j = 0; j < met_Tapered_pipes.Length; j++)
                            if (thrd_family == met_Tapered_pipes[j])
                            {
                                pipes.m_metric_flag = 1;
                                pipes.m_tapered_pipe = 1;
                                break;
                            }
                        if (pipes.m_straight_pipe == 1)
                        {
                            pipes.m_nominal_dia = Convert.ToDouble(dataReader["THD_DIA"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_internal_minori_diam = Convert.ToDouble(dataReader["THD_MINORI"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_external_minor_diameter = Convert.ToDouble(dataReader["THD_MINOR"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_thread_types = dataReader["THD_DESC"].ToString();
                            arrayList.Add(pipes);
                        }
                        else if (pipes.m_tapered_pipe == 1)
                        {

                            pipes.m_out_pipe_dia = Convert.ToDouble(dataReader["DIAMETER"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_nominal_dia = pipes.m_out_pipe_dia;
                            // As in the SQLite path, PITCH_DIA is converted from the column object
                            // and not from its string form.
                            pitch_real = Convert.ToDouble(dataReader["PITCH_DIA"], CultureInfo.InvariantCulture);
                            thrd_height = pipes.m_nominal_dia - pitch_real;
                            pipes.m_ext_thd = Convert.ToDouble(dataReader["THD_LENGTH"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_inside_dia = Convert.ToDouble(dataReader["TAP_DRILL"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_int_thrds = Convert.ToDouble(dataReader["THD_DEPTH"].ToString(), CultureInfo.InvariantCulture);
                            pipes.m_thd_hgt = Convert.ToDouble(Math.Round(thrd_height, 5).ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
                            pipes.m_thrd_external = dataReader["SIZE"].ToString() + " " + thrd_family;
                            pipes.m_thrd_internal = pipes.m_thrd_external;

                            arrayList.Add(pipes);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads six SQLite tables in order into one list: AI_DATA_THRD, AI_DATA_HW_PIPETAPDRILLS,
        /// DIN_DATA_THRD, DIN_DATA_HW_PIPETAPDRILLS, then the standard's own _DATA_THRD and
        /// _DATA_HW_PIPETAPDRILLS. With standard DIN the DIN tables are read twice. The writers
        /// drop a repeat only when it sits next to an identical diameter and family after sorting.
        /// </summary>
        public static void populateTablePipes(SQLiteConnection conDb, string storeTabName, int pipe_flag, string out_file_path, string strCultureName)
        {
            ArrayList arrayList = new ArrayList();
            bool found = true;
            string originalName = storeTabName;
            ArrayList thdTables = new ArrayList() { "AI_DATA_THRD", "AI_DATA_HW_PIPETAPDRILLS", "DIN_DATA_THRD", "DIN_DATA_HW_PIPETAPDRILLS" };
            thdTables.Add($"{storeTabName}_DATA_THRD");
            thdTables.Add($"{originalName}_DATA_HW_PIPETAPDRILLS");
            SQLiteDataReader datareader = null;
            // The first missing table stops the loop. Rows already loaded are discarded and
            // nothing is written, so the pipe output is all or nothing.
            for (int i = 0; i < thdTables.Count; i++)
            {
                datareader = QueryIDName(conDb, thdTables[i].ToString());
                if (datareader == null)
                {
                    found = false;
                    printTableNotExist(storeTabName);
                    break;
                }
                loadPipeData(ref datareader, ref arrayList);
            }
            if (found)
            {
                // Sorted with myPipeClass before writing. The writers' duplicate check compares
                // each row only with the last one written, so it depends on this order.
                IComparer pipeArrangeSize = new myPipeClass();
                arrayList.Sort(pipeArrangeSize);
                // Main passes pipe_flag 1, so this appends to the file the hole pass created.
                writeTextFile(arrayList, pipe_flag, out_file_path, strCultureName);
            }
        }

        /// <summary>
        /// OLE DB copy of populateTablePipes, reading the same six tables in the same order with
        /// the same all-or-nothing rule.
        /// </summary>
        public static void populateMDBTablePipes(OleDbConnection conDb, string storeTabName, int pipe_flag, string out_file_path, string strCultureName)
        {
            ArrayList arrayList = new ArrayList();
            bool found = true;
            string originalName = storeTabName;
            ArrayList thdTables = new ArrayList() { "AI_DATA_THRD", "AI_DATA_HW_PIPETAPDRILLS", "DIN_DATA_THRD", "DIN_DATA_HW_PIPETAPDRILLS" };
            thdTables.Add($"{storeTabName}_DATA_THRD");
            thdTables.Add($"{originalName}_DATA_HW_PIPETAPDRILLS");
            OleDbDataReader datareader = null;
            for (int i = 0; i < thdTables.Count; i++)
            {
                datareader = MDBQueryIDName(conDb, thdTables[i].ToString());
                if (datareader == null)
                {
                    found = false;
                    printTableNotExist(storeTabName);
                    break;
                }
                loadMDBPipeData(ref datareader, ref arrayList);
            }
            if (found)
            {
                IComparer pipeArrangeSize = new myPipeClass();
                arrayList.Sort(pipeArrangeSize);
                writeTextFile(arrayList, pipe_flag, out_file_path, strCultureName);
            }
        }
        
        /// <summary>
        /// Writes one hole row as five fields, each followed by ";" and two tabs except the last.
        /// The three diameters use "N3" in the given culture: three decimals with that culture's
        /// group and decimal marks, so 1234.5 prints as 1,234.500 in en-US and 1.234,500 in de-DE.
        /// Then come the full-size string and the family.
        /// </summary>
        public static void writeGrid(StreamWriter filehole, GridRow i, string strCultureName)
        {
            CultureInfo culture = CultureInfo.CreateSpecificCulture(strCultureName);
            filehole.Write(i.m_nominal_dia.ToString("N3", culture) + ";\t\t"); // Column A
            filehole.Write(i.m_internal_minori_diam.ToString("N3", culture) + ";\t\t"); // Column B
            filehole.Write(i.m_external_minor_diameter.ToString("N3", culture) + ";\t\t"); // Column C
            filehole.Write(i.m_threadtypes.ToString() + ";" + "\t\t"); // Column D
            filehole.Write(i.m_family.ToString()); //Column E
            filehole.WriteLine();
        }
        /// <summary>
        /// Writes a BeginMetric/EndMetric block. For holes it writes metric rows and skips a row
        /// only when both its diameter and family equal the last written row's. Example: 6.0/M,
        /// 6.0/M, 6.0/Mx0.75 writes the first and third rows. For pipes it writes metric straight
        /// then metric tapered sub-blocks. Any other pipe_flag writes only the markers.
        /// </summary>
        public static void printMetricData(ArrayList arraylist, ref StreamWriter filehole, int pipe_flag, string strCultureName)
        {
            filehole.WriteLine("BeginMetric");
            // diag starts at 0 and prevFamily at a single space. A first row with diameter 0 is
            // still written unless its family is also a single space.
            double diag = 0;
            string prevFamily = " ";
            if (pipe_flag == 0)
            {
                foreach (GridRow i in arraylist)
                {
                    if (i.m_metric_flag == 1)
                    {
                        if (diag != i.m_nominal_dia)
                        {
                            writeGrid(filehole, i, strCultureName);
                            diag = i.m_nominal_dia;
                            prevFamily = i.m_family;

                        }
                        else if (prevFamily != i.m_family)
                        {
                            writeGrid(filehole, i, strCultureName);
                            diag = i.m_nominal_dia;
                            prevFamily = i.m_family;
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
        /// Writes an inch block, then a metric block. pipe_flag 0 creates or overwrites the file,
        /// and pipe_flag 1 opens it for appending. After both passes the file holds Inch and Metric
        /// hole blocks followed by Inch and Metric pipe blocks, each pipe block holding a straight
        /// and a tapered section.
        /// </summary>
        public static void writeTextFile(ArrayList arraylist, int pipe_flag, string out_file_path, string strCultureName)
        {
            if (pipe_flag == 0)
            {
                StreamWriter filehole = new StreamWriter(out_file_path);
                printInchData(arraylist, ref filehole, pipe_flag, strCultureName);
                printMetricData(arraylist, ref filehole, pipe_flag, strCultureName);
                // Close flushes the writer. The pipe pass reopens the file only after this.
                filehole.Close();
            }
            else if (pipe_flag == 1)
            {
                StreamWriter filehole = null;
                if (!File.Exists(out_file_path))
                {
                    filehole = new StreamWriter(out_file_path);
                }
                else
                {
                    filehole = new StreamWriter(out_file_path, true);
                }
                printInchData(arraylist, ref filehole, pipe_flag, strCultureName);
                printMetricData(arraylist, ref filehole, pipe_flag, strCultureName);
                filehole.Close();
            }
        }
        /// <summary>
        /// Inch twin of printMetricData. It applies the same diameter-and-family duplicate skipping
        /// to rows with the inch flag, and for pipes it selects inch rows by passing flag 0.
        /// </summary>
        private static void printInchData(ArrayList arraylist, ref StreamWriter filehole, int pipe_flag, string strCultureName)
        {
            filehole.WriteLine("BeginInch");
            double diag = 0;
            string prevFamily = " ";
            if (pipe_flag == 0)
            {
                foreach (GridRow i in arraylist)
                {
                    if (i.m_inch_flag == 1)
                    {
                        if (diag != i.m_nominal_dia)
                        {
                            writeGrid(filehole, i, strCultureName);
                            diag = i.m_nominal_dia;
                            prevFamily = i.m_family;

                        }
                        else if (prevFamily != i.m_family)
                        {
                            writeGrid(filehole, i, strCultureName);
                            diag = i.m_nominal_dia;
                            prevFamily = i.m_family;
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
        /// Writes one tapered pipe as eight fields: outside diameter, thread length, tap drill,
        /// thread depth, thread height, external label, internal label and family. Numbers use
        /// plain ToString, so the current culture's decimal mark applies, unlike writeGrid's N3.
        /// PadRight(2) pads values shorter than two characters, so "1" becomes "1 ".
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
        /// Writes a straight pipe with the same five-column layout as writeGrid: nominal, internal
        /// minor, external minor, description and family. Numbers use default formatting instead of
        /// N3.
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
        /// Writes a BeginTaperPipe/EndTaperPipe section of tapered rows. flag 0 sets met_check,
        /// which is paired with m_inch_flag, so flag 0 selects inch rows and flag 1 selects metric
        /// rows. Any other flag writes only the markers. A row is skipped when its outside diameter
        /// and family both equal the last written row's.
        /// </summary>
        public static void printTaperedPipe(ArrayList arraylist, StreamWriter filehole, int flag)
        {
            int met_check = 0, in_check = 0;
            double diag = 0;
            string prevFamily = " ";
            filehole.WriteLine("BeginTaperPipe");
            if (flag == 0)
                met_check = 1;
            else if (flag == 1)
                in_check = 1;
            foreach (taperedPipe i in arraylist)
            {
                // && binds tighter than ||, so this reads as (tapered, met_check and inch) or
                // (tapered, in_check and metric).
                if (i.m_tapered_pipe == 1 && met_check == 1 && i.m_inch_flag == 1 || i.m_tapered_pipe == 1 && in_check == 1 && i.m_metric_flag == 1)
                {
                    if (diag != i.m_out_pipe_dia)
                    {
                        writeTapered(filehole, i);
                        diag = i.m_out_pipe_dia;
                        prevFamily = i.m_thrd_family;

                    }
                    else if (prevFamily != i.m_thrd_family)
                    {
                        writeTapered(filehole, i);
                        diag = i.m_out_pipe_dia;
                        prevFamily = i.m_thrd_family;
                    }
                }
            }
            filehole.WriteLine("EndTaperPipe");
        }
        /// <summary>
        /// Straight counterpart of printTaperedPipe. It uses the same flag mapping, flag 0 for inch
        /// and 1 for metric, but compares on nominal diameter when skipping repeats.
        /// </summary>
        public static void printStriaghtPipe(ArrayList arraylist, StreamWriter filehole, int flag)
        {
            int met_check = 0, in_check = 0;
            double diag = 0;
            string prevFamily = " ";
            filehole.WriteLine("BeginStraightPipe");
            if (flag == 0)
                met_check = 1;
            else if (flag == 1)
                in_check = 1;
            foreach (taperedPipe i in arraylist)
            {
                // Grouped as in printTaperedPipe: (straight, met_check and inch) or (straight,
                // in_check and metric).
                if (i.m_straight_pipe == 1 && met_check == 1 && i.m_inch_flag == 1 || i.m_straight_pipe == 1 && in_check == 1 && i.m_metric_flag == 1)
                {
                    if (diag != i.m_nominal_dia)
                    {
                        writeStraight(filehole, i);
                        diag = i.m_nominal_dia;
                        prevFamily = i.m_thrd_family;

                    }
                    else if (prevFamily != i.m_thrd_family)
                    {
                        writeStraight(filehole, i);
                        diag = i.m_nominal_dia;
                        prevFamily = i.m_thrd_family;
                    }
                }
            }
            filehole.WriteLine("EndStraightPipe");
        }

        /// <summary>
        /// Sets the family for FULL_SIZE values starting with "M". A value containing a space keeps
        /// the whole string. Otherwise one containing 'x' becomes "Mx" plus the text between the
        /// first and second 'x', and anything else becomes "M". Examples: "M 8" stays "M 8", "M8x1"
        /// becomes "Mx1", "M8" becomes "M". Values not starting with "M" are left unchanged.
        /// </summary>
        public static bool checkMseries(ref GridRow gridData, ref int ifmorgornone, ref int cnt)
        {
            char[] str = { ' ', 'x' };
            int j;
            int breakFlag = 0;
            //find M series
            for (j = 0; j < str.Length; j++)
            {
                // breakFlag is reset on each pass, so only the final pass, the 'x' test, decides
                // whether the plain "M" fallback below applies.
                breakFlag = 0;
                if (gridData.m_threadtypes.StartsWith("M"))
                {
                    if (gridData.m_threadtypes.Contains(str[j].ToString()) && j == 0)
                    {
                        gridData.m_family = gridData.m_threadtypes;
                        ifmorgornone = 1;
                        break;
                    }
                    else if (gridData.m_threadtypes.Contains(str[j].ToString()) && j == 1)
                    {
                        string[] temp = gridData.m_threadtypes.Split(str[j]);
                        string st = "Mx" + temp[1];
                        gridData.m_family = st;
                        ifmorgornone = 1;
                        break;
                    }
                    else
                    {
                        breakFlag = 1;
                    }
                }
            }
            if (breakFlag == 1)
            {
                gridData.m_family = "M";
                ifmorgornone = 1;
                breakFlag = 0;
            }
            // ifmorgornone is shared with the other checks and is never reset here. Once any
            // earlier check matched, this still increments cnt and returns true.
            if (ifmorgornone == 1)
            {
                cnt = cnt + 1;
                return true;
            }
            return false;
        }
        /// <summary>
        /// Any FULL_SIZE containing "Pg" anywhere (case-sensitive) gets family "PG". Like the other
        /// checks, it counts and returns true whenever ifmorgornone is already 1.
        /// </summary>
        public static bool checkPGseries(ref GridRow gridData, ref int ifmorgornone, ref int cnt)
        {
            //find PG series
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
            return false;
        }
        /// <summary>
        /// Sets the family for FULL_SIZE values starting with "G". It keeps the text before the
        /// first '-' if there is one, otherwise the text before the first '/', otherwise the whole
        /// string.
        /// </summary>
        public static bool checkGseries(ref GridRow gridData, ref int ifmorgornone, ref int cnt)
        {
            string st;
            int breakFlag = 0;
            int j;
            char[] str = { '-', '/' };

            //find G series
            for (j = 0; j < str.Length; j++)
            {
                breakFlag = 0;
                if (gridData.m_threadtypes.StartsWith("G"))
                {
                    if (gridData.m_threadtypes.Contains(str[j].ToString()))
                    {
                        // Example: "G1/2" has no '-', so the second pass splits on '/' and gives
                        // family "G1".
                        st = gridData.m_threadtypes.Split(str[j])[0];
                        gridData.m_family = st;
                        ifmorgornone = 1;
                        break;
                    }
                    else if (gridData.m_threadtypes.Contains(str[j].ToString()))
                    {
                        st = gridData.m_threadtypes.Split(str[j])[0];
                        gridData.m_family = st;
                        ifmorgornone = 1;
                        break;
                    }
                    else
                    {
                        breakFlag = 1;
                    }
                }
            }
            // Reached only when neither separator was found on the last pass, so the whole string
            // becomes the family, for example "G1".
            if (breakFlag == 1)
            {
                gridData.m_family = gridData.m_threadtypes;
                ifmorgornone = 1;
                breakFlag = 0;
            }
            if (ifmorgornone == 1)
            {
                cnt = cnt + 1;
                return true;
            }
            return false;
        }
        /// <summary>
        /// FULL_SIZE starting with "ST" gets family "ST". It uses the same shared-flag counting as
        /// the other checks.
        /// </summary>
        public static bool checkSTseries(ref GridRow gridData, ref int ifmorgornone, ref int cnt)
        {

            //find ST series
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
            return false;
        }

        /// <summary>
        /// Reads every remaining row into a GridRow, sets its family and unit flags, and adds it to
        /// arrayList1 when tab_cnt is 0 or arrayList2 when tab_cnt is 1. Other tab_cnt values drop
        /// the row. tab_cnt is read but not changed here. Numeric columns are converted from the
        /// column object: numbers are used directly and strings are parsed with the invariant
        /// culture.
        /// </summary>
        public static void loadHoleData(ref SQLiteDataReader dataReader, ref ArrayList arrayList1, ref ArrayList arrayList2, ref int tab_cnt)
        {
            String[] UTS_threads = { "NSC", "UNC", "UNF", "UN", "UNM", "NSF", "UNS" };
            String[] metric_threads = { "M", "PG", "Tr", "G", "AL", "Cu", "Kst", "ST", "R" };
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
                gridData.m_key = Convert.ToInt16(dataReader["KEY"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_thd_desc = dataReader["THD_DESC"].ToString();
                gridData.m_threadtypes = dataReader["FULL_SIZE"].ToString();
                gridData.m_thread_family = dataReader["SERIES"].ToString();
                gridData.m_enabled = Convert.ToBoolean(dataReader["ENABLED"]);
                int cnt = 0;
                ifmorgornone = 0;
                // An empty SERIES means the family is derived from FULL_SIZE by the M, G, PG and
                // ST checks, in that order. A later check can overwrite a family set by an earlier
                // one when its own pattern also matches.
                if (gridData.m_thread_family == "")
                {
                    checkMseries(ref gridData, ref ifmorgornone, ref cnt);
                    checkGseries(ref gridData, ref ifmorgornone, ref cnt);
                    checkPGseries(ref gridData, ref ifmorgornone, ref cnt);
                    checkSTseries(ref gridData, ref ifmorgornone, ref cnt);
                    // No check matched, so the raw FULL_SIZE becomes the family.
                    if (cnt == 0)
                    {
                        gridData.m_family = gridData.m_threadtypes;

                    }
                }
                else
                {
                    gridData.m_family = gridData.m_thread_family;
                }

                // The metric test is a prefix match with no break. Any family starting with a
                // listed prefix counts as metric, for example "Mx1", "M", "G1" or "Rc".
                for (int i = 0; i < metric_threads.Length; i++)
                {
                    if (gridData.m_family.StartsWith(metric_threads[i]))
                    {
                        gridData.m_metric_flag = 1;
                        gridData.m_inch_flag = 0;
                    }
                }

                // The inch test runs only for non-metric rows and needs an exact family match, so
                // "UNC" is inch but "UNC-2B" sets neither flag here.
                if (gridData.m_metric_flag != 1)
                {
                    for (int i = 0; i < UTS_threads.Length; i++)
                    {
                        if (gridData.m_family == UTS_threads[i])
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
        /// OLE DB copy of loadHoleData. The only difference is that each numeric column goes
        /// through its string form before invariant-culture parsing, so numeric text must use '.'
        /// as the decimal mark.
        /// </summary>
        public static void loadMDBHoleData(ref OleDbDataReader dataReader, ref ArrayList arrayList1, ref ArrayList arrayList2, ref int tab_cnt)
        {
            String[] UTS_threads = { "NSC", "UNC", "UNF", "UN", "UNM", "NSF", "UNS" };
            String[] metric_threads = { "M", "PG", "Tr", "G", "AL", "Cu", "Kst", "ST", "R" };
            int ifmorgornone = 0;
            while (dataReader.Read())
            {
                GridRow gridData = new GridRow();
                gridData.m_size = dataReader["SIZE"].ToString();
                gridData.m_nominal_dia = Convert.ToDouble(dataReader["THD_DIA"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_advance = Convert.ToDouble(dataReader["ADVANCE"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_internal_minori_diam = Convert.ToDouble(dataReader["THD_MINORI"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_external_minor_diameter = Convert.ToDouble(dataReader["THD_MINOR"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_tapDrill = Convert.ToDouble(dataReader["TAP_DRILL"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_tpu = Convert.ToDouble(dataReader["TPU"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_key = Convert.ToInt16(dataReader["KEY"].ToString(), CultureInfo.InvariantCulture);
                gridData.m_thd_desc = dataReader["THD_DESC"].ToString();
                gridData.m_threadtypes = dataReader["FULL_SIZE"].ToString();
                gridData.m_thread_family = dataReader["SERIES"].ToString();
                gridData.m_enabled = Convert.ToBoolean(dataReader["ENABLED"]);
                int cnt = 0;
                ifmorgornone = 0;
                if (gridData.m_thread_family == "")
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

                for (int i = 0; i < metric_threads.Length; i++)
                {
                    if (gridData.m_family.StartsWith(metric_threads[i]))
                    {
                        gridData.m_metric_flag = 1;
                        gridData.m_inch_flag = 0;
                    }
                }

                if (gridData.m_metric_flag != 1)
                {
                    for (int i = 0; i < UTS_threads.Length; i++)
                    {
                        if (gridData.m_family == UTS_threads[i])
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
        /// Reads two hole tables into two lists. The first is the standard's _DATA_THRD; the second
        /// is AM_DATA_THRD when the standard is exactly "AI" and AI_DATA_THRD otherwise. Example:
        /// "DIN" reads DIN_DATA_THRD, then AI_DATA_THRD. The comparison is case-sensitive, so "ai"
        /// takes the AI_DATA_THRD branch as its second table.
        /// </summary>
        public static void populateTableHole(SQLiteConnection conDb, string storeTabName, int pipe_flag, string out_file_path, string strCultureName)
        {
            ArrayList arrayList_unc = new ArrayList();
            ArrayList arrayList_met = new ArrayList();
            SQLiteDataReader datareader;
            bool found = true;
            string new_storeTabName = " ";
            int tab_cnt = 0;

            //if AI standard is given read AI data first, then AM data
            if (storeTabName == "AI")
            {
                storeTabName = storeTabName + "_DATA_THRD";
                new_storeTabName = "AM_DATA_THRD";
            }
            else //otherwise read the given standard first, then AI data
            {
                storeTabName = storeTabName + "_DATA_THRD";
                new_storeTabName = "AI_DATA_THRD";
            }
            while (tab_cnt < 2)
            {
                Console.WriteLine("Table name : " + storeTabName);
                // On failure storeTabName still holds the table that failed, so the not-found
                // message names it.
                datareader = QueryIDName(conDb, storeTabName);
                if (datareader == null)
                {
                    Console.WriteLine("DataReader null..");
                }
                //if the data is not null then check for rows
                if (datareader != null)
                {
                    //change tab name to read data from next table
                    storeTabName = new_storeTabName;
                    // An empty table still advances tab_cnt, so the second table always goes into
                    // the second list.
                    if (datareader.HasRows)
                    {
                        loadHoleData(ref datareader, ref arrayList_unc, ref arrayList_met, ref tab_cnt);
                    }
                    tab_cnt = tab_cnt + 1;
                }
                else
                {
                    // A missing table stops the loop, and nothing is written for holes.
                    found = false;
                    printTableNotExist(storeTabName);
                    break;
                }
            }
            if (found)
            {
                // Each list is sorted on its own, then the second is appended. In every output
                // block, rows from the first table therefore come before rows from the second.
                IComparer bySortSize = new comparerClass();
                arrayList_unc.Sort(bySortSize);
                arrayList_met.Sort(bySortSize);
                arrayList_unc.AddRange(arrayList_met);
                // Main passes pipe_flag 0 here, so this call creates or overwrites the text file.
                writeTextFile(arrayList_unc, pipe_flag, out_file_path, strCultureName);
            }
        }

        /// <summary>
        /// OLE DB copy of populateTableHole, with the same table choice, list routing,
        /// sort-then-append order and stop on the first missing table.
        /// </summary>
        public static void populateMDBTableHole(OleDbConnection conDb, string storeTabName, int pipe_flag, string out_file_path, string strCultureName)
        {
            ArrayList arrayList_unc = new ArrayList();
            ArrayList arrayList_met = new ArrayList();
            OleDbDataReader datareader;
            bool found = true;
            string new_storeTabName = " ";
            int tab_cnt = 0;

            //if AI standard is given read AI data first, then AM data
            if (storeTabName == "AI")
            {
                storeTabName = storeTabName + "_DATA_THRD";
                new_storeTabName = "AM_DATA_THRD";
            }
            else //otherwise read the given standard first, then AI data
            {
                storeTabName = storeTabName + "_DATA_THRD";
                new_storeTabName = "AI_DATA_THRD";
            }
            while (tab_cnt < 2)
            {
                Console.WriteLine("Table name : " + storeTabName);
                datareader = MDBQueryIDName(conDb, storeTabName);
                if (datareader == null)
                {
                    Console.WriteLine("DataReader null..");
                }
                //if the data is not null then check for rows
                if (datareader != null)
                {
                    //change tab name to read data from next table
                    storeTabName = new_storeTabName;
                    if (datareader.HasRows)
                    {
                        loadMDBHoleData(ref datareader, ref arrayList_unc, ref arrayList_met, ref tab_cnt);
                    }
                    tab_cnt = tab_cnt + 1;
                }
                else
                {
                    found = false;
                    printTableNotExist(storeTabName);
                    break;
                }
            }
            if (found)
            {
                IComparer bySortSize = new comparerClass();
                arrayList_unc.Sort(bySortSize);
                arrayList_met.Sort(bySortSize);
                arrayList_unc.AddRange(arrayList_met);
                writeTextFile(arrayList_unc, pipe_flag, out_file_path, strCultureName);
            }
        }
    }
}
