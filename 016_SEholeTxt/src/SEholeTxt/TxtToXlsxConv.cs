/*
 * Converts a semicolon-delimited text table of thread sizes into .xlsx workbooks with the
 * DocumentFormat.OpenXml SDK. ConvertHolestxtToXlsxFile drives a run: getCustomPath and
 * LocationOfExecutable locate the template, ReadInFile loads the lines, Check_Line_Format checks
 * the Begin/End marker order, and Write_Out_File_Data gathers each block into column lists for
 * Write_Excel_XLSX. That method creates one workbook per unit, from the template or from scratch.
 * It then appends the columns through InsertArray_Column, which opens and saves the package on
 * every call. Static fields carry the marker state, template path, per-unit flags, collected
 * diameters and log lists between these steps.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Data;
using System.Collections;
using System.Data.SQLite;
using System.Threading;
using System.Text;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using Microsoft.Win32;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using ExcelAPI = DocumentFormat.OpenXml.Spreadsheet;

namespace SEholeTxt
{
    /// <summary>
    /// Every member except txtFilePath is static, so each field below keeps its value across calls
    /// within one process. ConvertHolestxtToXlsxFile resets eCurrentHeader, the two log lists and
    /// bInchFile/bMetricFile on each run, and Write_Out_File_Data clears the two diameter lists.
    /// inchFileFlagOutput, metricFileFlagOutput, sUnit and customPath carry over from an earlier
    /// run unless something reassigns them.
    /// </summary>
    class TxtToXlsxConv
    {
        #region "Enums"
        /// <summary>
        /// Markers that may stand alone on a line of the input text; Check_Line_Format maps the
        /// lowercased line onto these values. BeginInch starts at 1, so the eight markers take 1 to
        /// 8 and NotDefined is 9. NotDefined is the start state before any marker has been seen.
        /// </summary>
        enum Header
        {
            BeginInch = 1,
            EndInch,
            BeginMetric,
            EndMetric, 
            BeginStraightPipe,
            EndStraightPipe, 
            BeginTaperPipe,
            EndTaperPipe,
            NotDefined
        };

        /// <summary>
        /// Numbers Units, Simple and Threaded from 1. The writing methods in this class do not use
        /// these values; they pick sheets by 1-based position in the workbook, where Instruction is
        /// 1, Units 2, Simple 3 and Threaded 4.
        /// </summary>
        enum SheetName
        {
            Units = 1,
            Simple,
            Threaded
        };

        #endregion
        #region Class Variables
        /// <summary>
        /// State of the marker check: the last marker that Check_Line_Format accepted. It must be
        /// set to NotDefined before the first line of a file is checked, which
        /// ConvertHolestxtToXlsxFile does. After the last line it has to be EndInch or EndMetric
        /// for the file to be accepted.
        /// </summary>
        private static Header eCurrentHeader;

        DBUtils txtFilePath = new DBUtils();
        /// <summary>
        /// Path of Output_Log.txt beside the running executable, set by LocationOfExecutable; the
        /// run summary in ConvertHolestxtToXlsxFile is written to this path.
        /// </summary>
        static string sOutputLog = null;
        static string sLocalizedTemplate = null;
        static string sEXEPath = null;
        /// <summary>
        /// True only when customPath names an existing file that TemplateFile_Format_Correct
        /// accepts. Write_Excel_XLSX reads it to choose between copying the template and building a
        /// workbook from scratch.
        /// </summary>
        static bool bHoleTemplate_Found = false;
        /// <summary>
        /// Full path of Holes.xlsx under Custom\HoleDatabaseConverter\bin, one folder above the
        /// install folder found in the registry. getCustomPath leaves it untouched when no install
        /// path is found, so it is null on a first run without one.
        /// </summary>
        static string customPath = null;
        /// <summary>
        /// Unit of the block being read, "inch" or "mm", set by the BeginInch and BeginMetric
        /// markers in Write_Out_File_Data. Write_Excel_XLSX compares it in lower case to choose the
        /// file name suffix, and writes it into the Units sheet.
        /// </summary>
        static string sUnit = null;
        /// <summary>
        /// Table name passed to ConvertHolestxtToXlsxFile. Write_Out_File_Data maps it to the
        /// suffix of the output file name and uses it as a key in DBUtils.mapDataBaseNames.
        /// </summary>
        static string standardName =  null;
        /// <summary>
        /// Set once Write_Excel_XLSX has created or passed the inch or metric workbook for this
        /// run. While true, later blocks of the same unit skip the existence check and the
        /// creation, and append to the same file. Both flags are cleared before Write_Out_File_Data
        /// runs.
        /// </summary>
        static bool bInchFile = false;
        static bool bMetricFile = false;
        static int nTotal_Files_To_Convert = 0;
        /// <summary>
        /// Set after CreateFile_From_Template has moved the copied template to its final name; no
        /// method here clears it.
        /// </summary>
        public static bool bFileCreated = false;
        /// <summary>
        /// Log lines for failed and converted blocks, recreated by ConvertHolestxtToXlsxFile and
        /// filled through Add_Msg_To_Array, which drops exact duplicates. The summary lines are
        /// inserted at their front before they are written to sOutputLog.
        /// </summary>
        public static ArrayList aFailed_LogInfo;
        public static ArrayList aPassed_LogInfo;
        /// <summary>
        /// Set from the two log list counts just before the summary lines are inserted.
        /// </summary>
        static int nPassed = 0;
        static int nFailed = 0;

        /// <summary>
        /// Distinct nominal diameters that Write_Excel_XLSX collects from column 5 of each threaded
        /// block: metric values go into the first list, inch values into the second.
        /// Write_Out_File_Data clears both before the first block. After all blocks it writes them
        /// to the Simple sheet, one row per diameter.
        /// </summary>
        public static System.Collections.ArrayList aMetricSimpleDia = new System.Collections.ArrayList();
        public static System.Collections.ArrayList aStandardSimpleDia = new System.Collections.ArrayList();  

        /// <summary>
        /// 0 until the first path or "already exists" message for that unit has been printed, then
        /// 1. Write_Excel_XLSX uses it so the console line appears once, and so that for an
        /// existing file only the first block returns a message while later blocks return silently.
        /// ConvertHolestxtToXlsxFile does not reset these.
        /// </summary>
        public static int inchFileFlagOutput = 0;
        public static int metricFileFlagOutput = 0;

        /// <summary>
        /// Header row of the Threaded sheet; CreateFile_From_Scratch splits it on commas into cells
        /// A1 to U1, 21 entries. Write_Excel_XLSX fills columns 1 to 5 and 7 to 15 by position, so
        /// the order here must match. Column 5 is Nominal Diameter, 7 and 8 are the minor
        /// diameters, 9 to 15 the pipe values, and Write_Excel_XLSX never writes column 6.
        /// </summary>
        static string sThreaded_Header = "Thread Type - Standard(1). Straight(2) or Tapered(3),Sub Type,Thread Family,Size,Nominal Diameter,Tap Drill Diameter,Internal Minor,External Minor,Outside Pipe Diameter,Length For External Threads,Inside Pipe Diameter,Length For Internal Threads,Thread Height,Thread Type External,Thread Type Internal,Start Chamfer Offset,Start Chamfer Angle,End Chamfer Offset,End Chamfer Angle,Hole Depth,V Bottom Angle";
        /// <summary>
        /// Header row of the Simple sheet, ten entries written to A1 to J1. The simple-diameter
        /// rows fill only the first four columns: sub type, size, fit and hole diameter.
        /// </summary>
        static string sSimple_Header = "Sub Type,Size,Fit,Hole Diameter,Start Chamfer Offset,Start Chamfer Angle,End Chamfer Offset,End Chamfer Angle,Hole Depth,V Bottom Angle";
        /// <summary>
        /// Header rows of the Counterbore sheet (14 entries, A1 to N1) and the Countersink sheet
        /// (13 entries, A1 to M1). No method in this class writes data rows to these two sheets.
        /// </summary>
        static string sCounterbore = "Sub Type,Size,Fit,Hole Diameter,Counterbore Diameter,Counterbore Depth,Start Chamfer Offset,Start Chamfer Angle,Neck Chamfer Offset,Neck Chamfer Angle,End Chamfer Offset,End Chamfer Angle,Hole Depth,V Bottom Angle";
        static string sCountersink = "Sub Type,Size,Fit,Hole Diameter,Countersink Diameter,Countersink Angle,Countersink Head Clearance,Start Chamfer Offset,Start Chamfer Angle,End Chamfer Offset,End Chamfer Angle,Hole Depth,V Bottom Angle";

        /// <summary>
        /// Set to true when Write_Excel_XLSX fails to create a workbook from the template or from
        /// scratch.
        /// </summary>
        public static bool bIsCreateXLSX = false;
        /// <summary>
        /// Receives the failure flag of Write_Out_File_Data, so it becomes true when writing out
        /// failed.
        /// </summary>
        public static bool bIsValidFile = false;
        #endregion 

        /// <summary>
        /// Appends each line of outFile to aData using Encoding.Default and skips zero-length
        /// lines. With bParseInput set, doubled quote pairs are removed and the line is trimmed
        /// before the empty test, so a line of only spaces is dropped; without it, such a line is
        /// kept as is. A missing file or a read error sets bFailure and leaves aData holding
        /// whatever was read so far. bFailure is never cleared here.
        /// </summary>
        private static void ReadInFile(ref string outFile, ref ArrayList aData, bool bParseInput, ref bool bFailure)
        {
            if (File.Exists(outFile))
            {
                StreamReader reader = null;
                string sInputLine = null;
                reader = null;
                try
                {
                    reader = new StreamReader(outFile, Encoding.Default);
                    sInputLine = reader.ReadLine();
                    while (sInputLine != null)
                    {
                        if (bParseInput)
                        {
                            sInputLine = sInputLine.Replace("\"\"", "");
                            sInputLine = sInputLine.Trim();
                        }
                        // Zero-length lines are dropped here so later steps never see them;
                        // Check_Line_Format also returns early for lines that are blank after
                        // trimming.
                        if (sInputLine.Length != 0)
                        {
                            aData.Add(sInputLine.ToString());
                        }
                        sInputLine = null;
                        sInputLine = reader.ReadLine();
                    }
                    reader.Close();
                }
                catch (Exception ex)
                {
                    // The exception text is discarded; the caller learns only that bFailure is
                    // set.
                    bFailure = true;
                }
                finally
                {
                    if (reader != null)
                    {
                        reader.Close();
                    }
                }
            }
            else
            {
                bFailure = true;
            }
        }

        #region "Check_Line_Format"
        /// <summary>
        /// Checks one line against the allowed marker order and updates eCurrentHeader. Blank lines
        /// and lines starting with a backslash pass untouched. A line that is none of the eight
        /// markers passes if it has at least one semicolon, whatever its field count, and fails if
        /// it has none. bValid and sMsg are set only on failure, so the caller must preset bValid
        /// to true for each line. Example: BeginInch, BeginStraightPipe, EndStraightPipe, EndInch
        /// moves the state from NotDefined through each of them in turn with no failure.
        /// </summary>
        public static void Check_Line_Format(ref string sInputLine, ref bool bValid, ref string sMsg)
        {
            string temp = null;
            Header eHeader = Header.NotDefined;
            string[] strSplitLine = null;
            temp = sInputLine.Trim();
            // Backslash lines are comments; Write_Out_File_Data skips them the same way, so they
            // never count as data or markers.
            if(temp.StartsWith("\\"))
            {
                return;
            }

            if (temp.Length == 0)
            {
                return;
            }
            try
            {
                // The pieces only serve to tell a data line from a stray word: "10;8.2" has two
                // pieces and passes, while "Foo" has one and fails.
                strSplitLine = temp.Split(';');
            }
            catch(Exception ex)
            {
                sMsg = "Exception: trying to split - " + temp;
                bValid = false;
            }
            // The whole trimmed line is compared in lower case, so "BEGININCH" is a marker but
            // "BeginInch;" is treated as a data line with two pieces.
            switch (temp.ToLower())
            {
                case "begininch":
                    eHeader = Header.BeginInch;
                    break;
                case "endinch":
                    eHeader = Header.EndInch;
                    break;
                case "beginmetric":
                    eHeader = Header.BeginMetric;
                    break;
                case "endmetric":
                    eHeader = Header.EndMetric;
                    break;
                case "beginstraightpipe":
                    eHeader = Header.BeginStraightPipe;
                    break;
                case "endstraightpipe":
                    eHeader = Header.EndStraightPipe;
                    break;
                case "begintaperpipe":
                    eHeader = Header.BeginTaperPipe;
                    break;
                case "endtaperpipe":
                    eHeader = Header.EndTaperPipe;
                    break;
                default:
                    if (strSplitLine.Length == 1)
                    {
                        bValid = false;
                        sMsg = "The following line is invalid: " + temp;
                    }
                    return;
            }
            // Each marker is accepted only after certain earlier markers. On acceptance
            // eCurrentHeader becomes that marker; on rejection it stays unchanged and the method
            // returns with bValid false and a message. The state keeps just the last marker, so it
            // does not record whether a pipe block was opened inside an inch block or a metric
            // block.
            switch (eHeader)
            {
                // BeginInch may open the file or follow a closed EndInch or EndMetric block. It is
                // refused inside any open block and right after a pipe block end, which EndInch or
                // EndMetric has to close first.
                case Header.BeginInch:
                    if (eCurrentHeader == Header.BeginInch)
                    {
                        bValid = false;
                        sMsg = "There is a BeginInch Header after a BeginInch.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndInch)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginMetric)
                    {
                        bValid = false;
                        sMsg = "There is a BeginInch Header after a BeginMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndMetric)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginInch Header after a BeginStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginInch Header after a EndStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginInch Header after a BeginTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginInch Header after a EndTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.NotDefined)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    break;
                // EndInch closes a block. It is accepted after BeginInch or after a finished
                // straight or tapered pipe block. It is refused at the very start, twice in a row,
                // after EndMetric, inside an open pipe block, and after an open BeginMetric.
                case Header.EndInch:
                    if (eCurrentHeader == Header.BeginInch)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndInch)
                    {
                        bValid = false;
                        sMsg = "There are two EndInch Headers in a row.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginMetric)
                    {
                        bValid = false;
                        sMsg = "There is a EndInch Header after a BeginMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndMetric)
                    {
                        bValid = false;
                        sMsg = "There is a EndInch Header after a EndMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndInch Header after a BeginStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndStraightPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndInch Header after a BeginTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndTaperPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.NotDefined)
                    {
                        bValid = false;
                        sMsg = "There is a EndInch at the beginning of the file.";
                        return;
                    }
                    break;
                // BeginMetric follows the same rule as BeginInch: allowed at the start or after
                // EndInch or EndMetric, refused inside an open block or right after a pipe block
                // end.
                case Header.BeginMetric:
                    if (eCurrentHeader == Header.BeginInch)
                    {
                        bValid = false;
                        sMsg = "There is a BeginInch Header after a BeginMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndInch)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginMetric)
                    {
                        bValid = false;
                        sMsg = "There is a BeginMetric Header after a BeginMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndMetric)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginMetric Header after a BeginStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginMetric Header after a EndStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginMetric Header after a BeginTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginMetric Header after a EndTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.NotDefined)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    break;
                // EndMetric is accepted after BeginInch, BeginMetric, EndStraightPipe or
                // EndTaperPipe, so the check does not require EndMetric to close a metric block.
                // It is refused at the start, after another unit end marker, and inside an open
                // pipe block.
                case Header.EndMetric:
                    if (eCurrentHeader == Header.BeginInch)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndInch)
                    {
                        bValid = false;
                        sMsg = "There is a EndMetric Header after a EndInch.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginMetric)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndMetric)
                    {
                        bValid = false;
                        sMsg = "There is a EndMetric Header after a EndMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndMetric Header after a BeginStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndStraightPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndMetric Header after a BeginTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndTaperPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.NotDefined)
                    {
                        bValid = false;
                        sMsg = "There is a EndInch at the beginning of the file.";
                        return;
                    }
                    break;
                // A straight pipe block may start only inside a unit block: right after BeginInch
                // or BeginMetric, or after an earlier pipe block has ended. It is refused at the
                // start of the file, after a unit block has closed, and inside another open pipe
                // block.
                case Header.BeginStraightPipe:
                    if (eCurrentHeader == Header.BeginInch)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndInch)
                    {
                        bValid = false;
                        sMsg = "There is a BeginStraightPipe Header after a EndInch.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginMetric)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndMetric)
                    {
                        bValid = false;
                        sMsg = "There is a BeginStraightPipe Header after a EndMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginStraightPipe Header after a BeginStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndStraightPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginStraightPipe Header after a BeginTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndTaperPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.NotDefined)
                    {
                        bValid = false;
                        sMsg = "There is a BeginStraightPipe at the beginning of the file.";
                        return;
                    }
                    break;
                // EndStraightPipe is accepted only straight after BeginStraightPipe; data lines in
                // between do not change the state, so the pair brackets the straight pipe rows.
                case Header.EndStraightPipe:
                    if (eCurrentHeader == Header.BeginInch)
                    {
                        bValid = false;
                        sMsg = "There is a EndStraightPipe Header after a BeginInch.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndInch)
                    {
                        bValid = false;
                        sMsg = "There is a EndStraightPipe Header after a EndInch.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginMetric)
                    {
                        bValid = false;
                        sMsg = "There is a EndStraightPipe Header after a BeginMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndMetric)
                    {
                        bValid = false;
                        sMsg = "There is a EndStraightPipe Header after a EndMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginStraightPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndStraightPipe Header after a EndStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndStraightPipe Header after a BeginTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndStraightPipe Header after a EndTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.NotDefined)
                    {
                        bValid = false;
                        sMsg = "There is a EndStraightPipe at the beginning of the file.";
                        return;
                    }
                    break;
                // BeginTaperPipe accepts the same predecessors as BeginStraightPipe: BeginInch,
                // BeginMetric, EndStraightPipe or EndTaperPipe.
                case Header.BeginTaperPipe:
                    if (eCurrentHeader == Header.BeginInch)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndInch)
                    {
                        bValid = false;
                        sMsg = "There is a BeginTaperPipe Header after a EndInch.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginMetric)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndMetric)
                    {
                        bValid = false;
                        sMsg = "There is a BeginTaperPipe Header after a EndMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginTaperPipe Header after a BeginStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndStraightPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a BeginTaperPipe Header after a BeginTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndTaperPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.NotDefined)
                    {
                        bValid = false;
                        sMsg = "There is a BeginTaperPipe at the beginning of the file.";
                        return;
                    }
                    break;
                // EndTaperPipe is accepted only when the current state is BeginTaperPipe, the same
                // rule as for the straight pipe end.
                case Header.EndTaperPipe:
                    if (eCurrentHeader == Header.BeginInch)
                    {
                        bValid = false;
                        sMsg = "There is a EndTaperPipe Header after a BeginInch.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndInch)
                    {
                        bValid = false;
                        sMsg = "There is a EndTaperPipe Header after a EndInch.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginMetric)
                    {
                        bValid = false;
                        sMsg = "There is a EndTaperPipe Header after a BeginMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndMetric)
                    {
                        bValid = false;
                        sMsg = "There is a EndTaperPipe Header after a EndMetric.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndTaperPipe Header after a BeginStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.EndStraightPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndTaperPipe Header after a EndStraightPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.BeginTaperPipe)
                    {
                        eCurrentHeader = eHeader;
                        return;
                    }
                    else if (eCurrentHeader == Header.EndTaperPipe)
                    {
                        bValid = false;
                        sMsg = "There is a EndTaperPipe Header after a EndTaperPipe.  This isn't a valid format for this file.";
                        return;
                    }
                    else if (eCurrentHeader == Header.NotDefined)
                    {
                        bValid = false;
                        sMsg = "There is a EndTaperPipe at the beginning of the file.";
                        return;
                    }
                    break;

                default:
                    return;
            }
        }
        #endregion

        #region "InsertSharedStringItem"
        /// <summary>
        /// Given text and a SharedStringTablePart, creates a SharedStringItem with the specified text 
        ///   and inserts it into the SharedStringTablePart. If the item already exists, returns its index.
        /// </summary>
        private static Int32 InsertSharedStringItem(string text, SharedStringTablePart shareStringPart)
        {
            // If the part does not contain a SharedStringTable, create one.
            if (shareStringPart.SharedStringTable == null)
            {
                // A newly added part has no table; creating one here lets the search below run on
                // an empty list, so the first string gets index 0.
                shareStringPart.SharedStringTable = new SharedStringTable();
            }

            // i counts items as they are scanned, so it is the zero-based index a cell stores to
            // refer to the string. Each call scans the whole table, so the cost grows with the
            // number of distinct strings in the workbook. Example: with items "Size" and "Fit",
            // searching "Fit" returns 1, while "Hole" finds nothing, is appended, and returns 2.
            Int32 i = 0;

            // Iterate through all the items in the SharedStringTable. If the text already exists, return its index.
            foreach (SharedStringItem item in shareStringPart.SharedStringTable.Elements<SharedStringItem>())
            {
                // The comparison is exact and case-sensitive on InnerText, so "Exact" and "exact"
                // become two entries.
                if (item.InnerText == text)
                {
                    return i;
                }
                i++;
            }

            // The text does not exist in the part. Create the SharedStringItem and return its index.
            shareStringPart.SharedStringTable.AppendChild(new SharedStringItem(new DocumentFormat.OpenXml.Spreadsheet.Text(text)));
            // Save writes the table XML into its part; the package file itself is written when the
            // document is closed.
            shareStringPart.SharedStringTable.Save();

            return i;

        }
        #endregion 

        #region "InsertCellInWorksheet"
        /// <summary>
        // Given a column name, a row index, and a WorksheetPart, inserts a cell into the worksheet. 
        // If the cell already exists, returns it. 
        /// </summary>
        private static ExcelAPI.Cell InsertCellInWorksheet(string columnName, uint rowIndex, WorksheetPart worksheetPart, ExcelAPI.Worksheet worksheet, ExcelAPI.SheetData sheetData)
        {
            // The A1-style reference, e.g. column "D" and row 7 give "D7"; it is the key used to
            // find an existing cell.
            string cellReference = columnName + rowIndex.ToString(); 

            // If the worksheet does not contain a row with the specified row index, insert one.
            ExcelAPI.Row row;
            // A missing row is appended at the end of SheetData without sorting, so rows appear in
            // the file in the order they were created.
            if (sheetData.Elements<ExcelAPI.Row>().Where(r => r.RowIndex == rowIndex).Count() != 0)
            {
                row = sheetData.Elements<ExcelAPI.Row>().Where(r => r.RowIndex == rowIndex).First();
            }
            else
            {
                row = new ExcelAPI.Row() { RowIndex = rowIndex };
                sheetData.Append(row);
            }

            // If there is not a cell with the specified column name, insert one.  
            if (row.Elements<ExcelAPI.Cell>().Where(c => c.CellReference.Value == columnName + rowIndex.ToString()).Count() > 0)
            {
                // An existing cell is returned as it is, so the caller overwrites its value and
                // type; writing twice to the same cell never duplicates it.
                return row.Elements<ExcelAPI.Cell>().Where(c => c.CellReference.Value == cellReference).First();

            }
            else
            {
                // Cells must be in sequential order according to CellReference. Determine where to insert the new cell.
                ExcelAPI.Cell refCell = null;
                foreach (ExcelAPI.Cell cell in row.Elements<ExcelAPI.Cell>())
                {
                    // Cells are compared by reference text, ignoring case, and the new cell goes
                    // before the first one that sorts after it: with A1 and C1 present, B1 is
                    // placed before C1. Text order equals column order only while references have
                    // the same number of letters, which holds for the columns A to U used in this
                    // class.
                    if (string.Compare(cell.CellReference.Value, cellReference, true) > 0)
                    {
                        refCell = cell;
                        break;
                    }
                }

                ExcelAPI.Cell newCell = new ExcelAPI.Cell() { CellReference = cellReference };
                // When no later cell exists, refCell stays null and InsertBefore puts the new cell
                // at the end of the row.
                row.InsertBefore(newCell, refCell);

                return newCell;
            }
        }
        #endregion 

        #region "ColumnNameFromIndex"
        /// <summary>
        /// Turns a 1-based column number into its letter name, in base 26 with digits A to Z and no
        /// zero. Each pass takes (n - 1) mod 26 as the last letter, with 65 being 'A', then removes
        /// it and divides by 26. Example 28: remainder 1 gives "B" and (28 - 1) / 26 = 1; remainder
        /// 0 then gives "A"; result "AB". 26 gives "Z", and 0 gives an empty string.
        /// </summary>
        public static string ColumnNameFromIndex(uint columnIndex)
        {
            uint remainder;
            string columnName = "";

            while (columnIndex > 0)
            {
                remainder = (columnIndex - 1) % 26;
                columnName = Convert.ToChar(65 + remainder).ToString() + columnName;
                columnIndex = (columnIndex - remainder) / 26;
                
            }
            return columnName;
        }
        #endregion
        #region "InsertValue"
        /// <param name="docName">File name</param>
        /// <param name="nSheet">Sheet number</param>
        /// <param name="nColumn">Column</param>
        /// <param name="nRow">Row number</param>
        /// <param name="nValueType">0 = string, 1 = int, 2 = double</param>
        public static void InsertValue(string docName, int nSheet, uint nColumn, int nRow, int nValueType, string sValue, int nValue, double dValue)
        {
            // Open the document for editing.
            int nSheet_Number = 1;
            // Writes one value into one cell and saves the workbook, opening the file anew on each
            // call. nSheet counts sheets from 1 in workbook order and must not exceed the sheet
            // count. nRow -1 means the row index of the last existing row, so the value lands in
            // that row rather than in a new one. nValueType 0 stores sValue through the shared
            // string table, 1 stores nValue, and any other value stores dValue; the last two are
            // typed as numbers.
            SpreadsheetDocument spreadsheetDocument = null;
            try
            {
                // Opening with true gives write access, which needs an existing, writable package.
                spreadsheetDocument = SpreadsheetDocument.Open(docName, true);
            }
            catch(Exception ex)
            {
            }
            using (spreadsheetDocument)
            {
                SharedStringTablePart shareStringPart;
                int intSSTID = 0;

                // I only want to add  the value to the shared string table, if it is a string value.
                if (nValueType == 0)
                {
                    // The first shared string part is reused so all text cells of the workbook
                    // index one table; a new part is added only to a workbook that has none.
                    if (spreadsheetDocument.WorkbookPart.GetPartsOfType<SharedStringTablePart>().Count() > 0)
                    {
                        shareStringPart = spreadsheetDocument.WorkbookPart.GetPartsOfType<SharedStringTablePart>().First();
                    }
                    else
                    {
                        shareStringPart = spreadsheetDocument.WorkbookPart.AddNewPart<SharedStringTablePart>();
                    }

                    // Insert the text into the SharedStringTablePart.
                    intSSTID = InsertSharedStringItem(sValue, shareStringPart);
                }

                // Get the specific sheet. 
                WorkbookPart wbPart = spreadsheetDocument.WorkbookPart;

                // Declare and instantiate the specified worksheet part. 
                WorksheetPart worksheetPart = null;

                // Sheets are walked in the order the workbook lists them, counting from 1, and the
                // matching sheet's relationship id gives its WorksheetPart. In the layout built by
                // CreateFile_From_Scratch, 2 is Units, 3 Simple and 4 Threaded.
                Sheets thesheets = spreadsheetDocument.WorkbookPart.Workbook.GetFirstChild<Sheets>();
                foreach (Sheet sht in thesheets)
                {
                    string sName = (string)sht.Name;
                    if (nSheet_Number == nSheet)
                    {
                        worksheetPart = (WorksheetPart)spreadsheetDocument.WorkbookPart.GetPartById(sht.Id);
                        break;
                    }

                    nSheet_Number = nSheet_Number + 1;
                }
                DocumentFormat.OpenXml.Spreadsheet.Worksheet worksheet = worksheetPart.Worksheet;

                ExcelAPI.SheetData sheetData = worksheet.GetFirstChild<ExcelAPI.SheetData>();
                try
                {
                    // Example: with rows 1 to 5 present, nRow -1 becomes 5, and the value fills or
                    // overwrites a cell in row 5.
                    if (nRow == -1)
                    {
                        ExcelAPI.Row LastRow = sheetData.Elements<ExcelAPI.Row>().LastOrDefault();
                        if (LastRow != null) 
                        {
                            nRow = (int)LastRow.RowIndex.Value;
                       }
                    }
                }
                catch (Exception ex)
                {

                }

                ExcelAPI.Cell cell = InsertCellInWorksheet(ColumnNameFromIndex(nColumn), (uint)nRow, worksheetPart, worksheet, sheetData);

                if(nValueType == 0)
                {
                    // A text cell holds the shared string index, not the text; DataType
                    // SharedString tells readers to look the index up.
                    cell.CellValue = new ExcelAPI.CellValue(intSSTID.ToString());
                            cell.DataType = new EnumValue<ExcelAPI.CellValues>(ExcelAPI.CellValues.SharedString);
                }
                else
                {
                    if(nValueType == 1)
                    {
                        cell.CellValue = new ExcelAPI.CellValue(nValue.ToString());
                    }
                    else
                    {
                        cell.CellValue = new ExcelAPI.CellValue(dValue.ToString());
                    }
                    cell.DataType = new EnumValue<ExcelAPI.CellValues>(ExcelAPI.CellValues.Number);
                }

                // Workbook.Save writes only the workbook part. The worksheet and shared string
                // changes reach the file when the document is closed, because
                // SpreadsheetDocument.Open auto-saves by default.
                spreadsheetDocument.WorkbookPart.Workbook.Save();

                // Close the document.
                spreadsheetDocument.Close();



            }
        }
        #endregion 
        #region "GetSEInstallationLocation"
        /// <summary>
        /// Finds an install folder in the registry and returns it with a trailing backslash, or
        /// returns an empty string when the top key is absent. It reads the release subkeys,
        /// removes their "version " prefix, and tries the numbers in reverse text order. For each
        /// number it reads the native CurrentVersion key first and the Wow6432Node copy second. The
        /// first candidate whose InstallPath directory exists ends the search; if none exists,
        /// strInstallPath keeps the last candidate's value.
        /// </summary>
        private static void GetSEInstallationLocation(ref string strInstallPath)
        {
            string sPrefPath = "";
            strInstallPath = "";

            ArrayList arr = new ArrayList();

            RegistryKey oSolidEdgeKey = RegistryHelpers.GetRegistryKey(@"SOFTWARE\Unigraphics Solutions\Solid Edge");
            if (oSolidEdgeKey != null)
            {
                string[] oSubkeyNames = oSolidEdgeKey.GetSubKeyNames();
                string release = "version ";
                // If more than one release is installed, the newest one is tried first
                for (int i = 0; i < oSubkeyNames.Length; i++)
                {
                    string num = oSubkeyNames[i];

                    // The prefix test ignores case, so "Version 224" and "version 224" both give
                    // "224"; a subkey without the prefix is kept whole.
                    if (num.ToLower().StartsWith(release))
                    {
                        num = num.Substring(release.Length);
                    }

                    arr.Add(num);
                }
                // Sorting is by text, so ["223", "224"] becomes ["224", "223"] after Reverse.
                // Numbers of different length do not sort by value; "99" comes before "224".
                arr.Sort();
                arr.Reverse();
                oSolidEdgeKey.Close();
            }
            if (arr.Count > 0)
            {
                foreach (string item in arr)
                {
                    // Cleared for each candidate so that a path whose directory is missing is not
                    // carried into the next candidate's check.
                    strInstallPath = null;
                    // The number is put back into the key name, so "224" reads ...\Version
                    // 224\CurrentVersion.
                    RegistryKey oVersionKey = RegistryHelpers.GetRegistryKey(@"SOFTWARE\Unigraphics Solutions\Solid Edge\Version ###\CurrentVersion".Replace("###", item));
                    if (oVersionKey != null)
                    {
                        object installPath = oVersionKey.GetValue("InstallPath");
                        strInstallPath = installPath != null ? installPath.ToString() : "";

                        object prefPath = oVersionKey.GetValue("PreferencesPath");
                        sPrefPath = prefPath != null ? prefPath.ToString() : "";
                    }
                    else
                    {
                        // Wow6432Node holds the keys that a 32-bit installer writes on 64-bit
                        // Windows, so it is tried when the native view has no such key.
                        oVersionKey = RegistryHelpers.GetRegistryKey(@"SOFTWARE\Wow6432Node\Unigraphics Solutions\Solid Edge\Version ###\CurrentVersion".Replace("###", item));
                        if (oVersionKey != null)
                        {
                            object installPath = oVersionKey.GetValue("InstallPath");
                            strInstallPath = installPath != null ? installPath.ToString() : "";

                            object prefPath = oVersionKey.GetValue("PreferencesPath");
                            sPrefPath = prefPath != null ? prefPath.ToString() : "";
                        }
                    }
                    if (oVersionKey != null)
                    {
                        oVersionKey.Close();
                    }
                    // Without an install path, use r:\program64 when the preferences are on the r: drive
                    if (string.IsNullOrEmpty(strInstallPath) && sPrefPath.Length > 0)
                    {
                        string sNetworkDrive = @"r:\";

                        // StartsWith with ignoreCase true accepts "R:\" as well as "r:\"; the null
                        // culture means the current culture is used.
                        if (sPrefPath.StartsWith(sNetworkDrive, true, null))
                        {
                            strInstallPath = @"r:\program64\";
                        }
                    }

                    // A trailing backslash is added when missing, e.g. "C:\Apps\Program" becomes
                    // "C:\Apps\Program\"; getCustomPath relies on it to climb exactly one folder.
                    if (Directory.Exists(strInstallPath))
                    {
                        if (strInstallPath.EndsWith(@"\"))
                        {
                            break;
                        }
                        strInstallPath = strInstallPath + @"\";
                        break;
                    }
                }
            }
        }
        #endregion 
        #region "getCustomPath"
        /// <summary>
        /// Sets customPath to the Holes.xlsx template in the Custom\HoleDatabaseConverter\bin folder
        /// of the Solid Edge installation.
        /// </summary>
        private static void getCustomPath()
        {
            string strInstallPath = string.Empty;

            GetSEInstallationLocation(ref strInstallPath);

            // Without an install path, customPath keeps whatever value it had, which is null
            // before any successful call.
            if (string.IsNullOrEmpty(strInstallPath))
            {
                return;
            }
            // With a trailing backslash, the first GetParent returns the install folder itself and
            // the second returns its parent. Example: "C:\Apps\Prod\Program\" gives
            // "C:\Apps\Prod\Program", then "C:\Apps\Prod", and the result is
            // "C:\Apps\Prod\Custom\HoleDatabaseConverter\bin\Holes.xlsx".
            customPath = Directory.GetParent(strInstallPath).FullName;
            customPath = Directory.GetParent(customPath).FullName;
            // Only a drive root such as "D:\" still ends with a backslash at this point, so the
            // second form avoids a doubled separator.
            if (!customPath.EndsWith(@"\"))
            {
                customPath = customPath + @"\Custom\HoleDatabaseConverter\bin\Holes.xlsx";
            }
            else
            {
                customPath = customPath + @"Custom\HoleDatabaseConverter\bin\Holes.xlsx";
            }
        }
        #endregion
        #region "RemoveAttribute"
        /// <summary>
        /// Clears the given bits with AND NOT. Example: ReadOnly | Archive with ReadOnly removed
        /// leaves Archive; bits that were not set stay unchanged.
        /// </summary>
        private static FileAttributes RemoveAttribute(FileAttributes attributes, FileAttributes attributesToRemove)
        {
            return attributes & ~attributesToRemove;
        }
        #endregion
        #region "CreateFile_From_Template"
        /// <summary>
        /// Copies the template at customPath to sFileName through a Temp folder beside it: first to
        /// Temp\Holes.xlsx, then renamed inside Temp to the target's file name, then moved to
        /// sFileName. It needs customPath to end in "\Holes.xlsx", which getCustomPath supplies,
        /// and it runs only when bHoleTemplate_Found is true. A missing template sets bFailed
        /// without a message; any I/O exception sets bFailed and puts its text in sMsg.
        /// </summary>
        private static void CreateFile_From_Template(ref string sFileName, ref bool bFailed, ref string sMsg)
        {
            System.IO.FileInfo currentPktFile = null;
            string tempDir = null;

            string stempToken = "\\Holes.xlsx";
            int lastIndex = customPath.LastIndexOf(stempToken);
            // Example: "C:\Apps\Prod\Custom\HoleDatabaseConverter\bin\Holes.xlsx" becomes
            // "C:\Apps\Prod\Custom\HoleDatabaseConverter\bin".
            tempDir = customPath.Remove(lastIndex, stempToken.Length);

            try
            {  
                if (File.Exists(customPath) == true)
                {
                    
                    if (Directory.Exists(tempDir + @"\Temp") == false)
                    {
                        Directory.CreateDirectory(tempDir + @"\Temp");
                    }

                    currentPktFile = new FileInfo(sFileName);

                    string destFile = null;
                    destFile = tempDir + @"\Temp\Holes.xlsx";

                    // File.Copy without overwrite throws when Temp\Holes.xlsx is already there,
                    // and File.Move throws when its destination exists; either one lands in the
                    // catch below with bFailed set. Write_Excel_XLSX calls this only after
                    // checking that sFileName does not exist.
                    File.Copy(customPath, destFile);
                    File.Move(destFile, tempDir + @"\Temp\" + currentPktFile.Name);
                    File.Move(tempDir + @"\Temp\" + currentPktFile.Name, sFileName);
                    bFileCreated = true;

                    // File.Copy keeps the template's attributes, so a read-only template would
                    // give a read-only workbook that the later SpreadsheetDocument.Open(..., true)
                    // calls could not write; the flag is cleared here.
                    FileAttributes attributes = File.GetAttributes(sFileName);
                    if ((attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
                    {
                        attributes = RemoveAttribute(attributes, FileAttributes.ReadOnly);
                        File.SetAttributes(sFileName, attributes);
                    }

                }
                else
                {
                    bFailed = true;
                }
            }
            catch (Exception ex)
            {
                bFailed = true;
                sMsg = ex.Message;
            }
        }
        #endregion
        #region "CreateSpreadsheetWorkbook"
        /// <summary>
        /// Creates the Spreadsheet and adds the Instruction sheet
        /// </summary>
        /// <param name="sFileName"></param>
        /// <param name="sSheetName"></param>
        public static void CreateSpreadsheetWorkbook(string sFileName, string sSheetName)
        {
            // Create a spreadsheet document by supplying the filepath.
            // By default, AutoSave = true, Editable = true, and Type = xlsx.

            SpreadsheetDocument spreadsheetDocument = null;
            // Create makes a new package at sFileName. The workbook part gets one worksheet, which
            // becomes sheet position 1 with SheetId 1.
            spreadsheetDocument = SpreadsheetDocument.Create(sFileName, SpreadsheetDocumentType.Workbook);

            // Add a WorkbookPart to the document.
            WorkbookPart wbPart = spreadsheetDocument.AddWorkbookPart();
            wbPart.Workbook = new DocumentFormat.OpenXml.Spreadsheet.Workbook();
            wbPart.Workbook.Save();

            // Add a WorksheetPart to the WorkbookPart.
            WorksheetPart wsPart1 = wbPart.AddNewPart<WorksheetPart>();
            wsPart1.Worksheet = new DocumentFormat.OpenXml.Spreadsheet.Worksheet(new SheetData());
            wbPart.Workbook.Save();

            // Add Sheets to the Workbook.
            Sheets sheets = spreadsheetDocument.WorkbookPart.Workbook.
                AppendChild<Sheets>(new Sheets());
            // Append a new worksheet and associate it with the workbook.
            Sheet sheet1 = new Sheet()
            {
                Id = spreadsheetDocument.WorkbookPart.GetIdOfPart(wsPart1),
                SheetId = (UInt32)1,
                Name = sSheetName
            };
            // The Sheet entry binds the name to the worksheet through wsPart1's relationship id;
            // Add_Sheet_To_Workbook later continues the SheetId numbering from the highest id
            // found.
            sheets.Append(sheet1);

            // Add new styles part 
            WorkbookStylesPart workbookStylesPart = spreadsheetDocument.WorkbookPart.AddNewPart<WorkbookStylesPart>();
            workbookStylesPart.Stylesheet = new Stylesheet();
            workbookStylesPart.Stylesheet.Save();

            // Styles are added while the document is still open, so AddBasicStyles fills the empty
            // Stylesheet created just above.
            AddBasicStyles(spreadsheetDocument);

            // Close the document.
            wbPart.Workbook.Save();
            spreadsheetDocument.Close();
        }
        #endregion
        #region "InsertValue"

        /// <param name="docName">File name</param>
        /// <param name="nSheet">Sheet number</param>
        /// <param name="nColumn">Column</param>
        /// <param name="nRow">Row number</param>
        /// <param name="nValueType">0 = string, 1 = int, 2 = double</param>
        public static void InsertValue(string docName, int nSheet, int nColumn, int nRow, int nValueType, string sValue, int nValue, double dValue)
        {
            // Open the document for editing.
            int nSheet_Number = 1;
            // Same steps as the uint overload. Every call in this class passes an int column, so
            // this is the overload that CreateFile_From_Scratch and Write_Excel_XLSX reach.
            SpreadsheetDocument spreadsheetDocument = null;
            try
            {
                spreadsheetDocument = SpreadsheetDocument.Open(docName, true);
            }
            catch (Exception ex)
            {
                string dd = ex.Message;
            }
            using (spreadsheetDocument)
            {
                SharedStringTablePart shareStringPart;
                int intSSTID = 0;

                // I only want to add  the value to the shared string table, if it is a string value.
                if (nValueType == 0)
                {
                    if (spreadsheetDocument.WorkbookPart.GetPartsOfType<SharedStringTablePart>().Count() > 0)
                    {
                        shareStringPart = spreadsheetDocument.WorkbookPart.GetPartsOfType<SharedStringTablePart>().First();
                    } 
                    else 
                    {
                        shareStringPart = spreadsheetDocument.WorkbookPart.AddNewPart<SharedStringTablePart>();
                    }

                    // Insert the text into the SharedStringTablePart.
                    intSSTID = InsertSharedStringItem(sValue, shareStringPart);
                }

                // Get the specific sheet. 
                WorkbookPart wbPart = spreadsheetDocument.WorkbookPart;

                // Declare and instantiate the specified worksheet part. 
                WorksheetPart worksheetPart = null;

                Sheets thesheets = spreadsheetDocument.WorkbookPart.Workbook.GetFirstChild<Sheets>();
                foreach (Sheet sht in thesheets)
                {
                    string sName = (string)sht.Name;
                    if (nSheet_Number == nSheet)
                    {
                        worksheetPart = (WorksheetPart)spreadsheetDocument.WorkbookPart.GetPartById(sht.Id);
                        break;
                    }

                    nSheet_Number = nSheet_Number + 1;
                }
                DocumentFormat.OpenXml.Spreadsheet.Worksheet worksheet = worksheetPart.Worksheet;

                ExcelAPI.SheetData sheetData = worksheet.GetFirstChild<ExcelAPI.SheetData>();
                try
                {
                    // Row -1 resolves to the last existing row index, so the write lands in that
                    // row; Write_Excel_XLSX passes row 1 instead to put the unit in A1.
                    if (nRow == -1)
                    {
                        ExcelAPI.Row LastRow = sheetData.Elements<ExcelAPI.Row>().LastOrDefault();
                        if (LastRow != null)
                        {
                            nRow = (int)LastRow.RowIndex.Value;
                        }
                    }
                }
                catch (Exception ex)
                {

                }

                ExcelAPI.Cell cell = InsertCellInWorksheet(ColumnNameFromIndex((uint)nColumn), (uint)nRow, worksheetPart, worksheet, sheetData);

                if (nValueType == 0)
                {
                    cell.CellValue = new ExcelAPI.CellValue(intSSTID.ToString());
                    cell.DataType = new EnumValue<ExcelAPI.CellValues>(ExcelAPI.CellValues.SharedString);
                }
                else
                {
                    if (nValueType == 1)
                    {
                        cell.CellValue = new ExcelAPI.CellValue(nValue.ToString());
                    }
                    else
                    {
                        cell.CellValue = new ExcelAPI.CellValue(dValue.ToString());
                    }
                    cell.DataType = new EnumValue<ExcelAPI.CellValues>(ExcelAPI.CellValues.Number);
                }

                spreadsheetDocument.WorkbookPart.Workbook.Save();

                // Close the document.
                spreadsheetDocument.Close();



            }
        }
        #endregion 
        #region "CreateFile_From_Scratch"
        /// <summary>
        /// Builds a workbook with six sheets in the order Instruction, Units, Simple, Threaded,
        /// Counterbore, Countersink, the same count TemplateFile_Format_Correct requires of the
        /// template. It fills row 1 of sheets 3 to 6 with the header names. Nothing happens when
        /// sFileName already exists. Each header cell goes through InsertValue, which opens and
        /// saves the file, so the 10 + 21 + 14 + 13 = 58 cells mean 58 open-save cycles. An
        /// exception stops the build and reports its message.
        /// </summary>
        private static void CreateFile_From_Scratch(string sFileName, ref bool bFailed, ref string sMsg)
        {
            int nSimple = 1;
            int nThreaded = 2;

            int nCol = 1;
            int nRow = 1;
            string sTemp = "";
            int nType = 0;
            int i = 0;
            string[] strSplitLine = null;

            if (File.Exists(sFileName) == false)
            {
                try
                {
                    // Instruction comes first because later writes find sheets by position; moving
                    // any of these calls shifts every sheet number used in Write_Excel_XLSX.
                    CreateSpreadsheetWorkbook(sFileName, "Instruction");

                    Add_Sheet_To_Workbook(sFileName, "Units");

                    Add_Sheet_To_Workbook(sFileName, "Simple");

                    Add_Sheet_To_Workbook(sFileName, "Threaded");

                    Add_Sheet_To_Workbook(sFileName, "Counterbore");

                    Add_Sheet_To_Workbook(sFileName, "Countersink");

                    // Sheet 3 is Simple: its ten names go to A1 to J1 as shared strings (nType 0).
                    strSplitLine = sSimple_Header.Split(',');
                    nSimple = 3;
                    nRow = 1;
                    for (nCol = 1; nCol <= strSplitLine.Length; nCol++)
                    {
                        i = nCol;
                        sTemp = (string)strSplitLine[nCol - 1];
                        InsertValue(sFileName, nSimple, i, nRow, nType, sTemp, 0, 0.0);
                    }

                    // Sheet 4 is Threaded: its 21 names go to A1 to U1, and Write_Excel_XLSX
                    // appends the block rows below them.
                    strSplitLine = sThreaded_Header.Split(',');
                    nThreaded = 4;
                    nRow = 1;
                    for (nCol = 1; nCol <= strSplitLine.Length; nCol++)
                    {
                        i = nCol;
                        sTemp = (string)strSplitLine[nCol - 1];
                        InsertValue(sFileName, nThreaded, i, nRow, nType, sTemp, 0, 0.0);
                    }

                    // Sheets 5 and 6 reuse nThreaded as the sheet number; Counterbore gets A1 to
                    // N1 and Countersink gets A1 to M1.
                    strSplitLine = sCounterbore.Split(',');
                    nThreaded = 5;
                    nRow = 1;
                    for (nCol = 1; nCol <= strSplitLine.Length; nCol++)
                    {
                        i = nCol;
                        sTemp = (string)strSplitLine[nCol - 1];
                        InsertValue(sFileName, nThreaded, i, nRow, nType, sTemp, 0, 0.0);
                    }

                    strSplitLine = sCountersink.Split(',');
                    nThreaded = 6;
                    nRow = 1;
                    for (nCol = 1; nCol <= strSplitLine.Length; nCol++)
                    {
                        i = nCol;
                        sTemp = (string)strSplitLine[nCol - 1];
                        InsertValue(sFileName, nThreaded, i, nRow, nType, sTemp, 0, 0.0);
                    }
                    
                }
                catch (Exception ex)
                {
                    bFailed = true;
                    sMsg = ex.Message;
                }
            }


        }

        #endregion
        #region "Add_Sheet_To_Workbook"
        // Add a new sheet for the standard
        public static void Add_Sheet_To_Workbook(string sFileName, string sSheetName)
        {
            // Appends one empty worksheet at the end of the sheet list, so the new sheet's
            // position is the old sheet count plus one. Exceptions are caught and not passed on,
            // so the caller cannot tell whether a sheet was added.
            try
            {
                // Open the document for editing.
                SpreadsheetDocument spreadSheet = SpreadsheetDocument.Open(sFileName, true);
                using (spreadSheet)
                {
                    WorksheetPart worksheetPart = spreadSheet.WorkbookPart.AddNewPart<WorksheetPart>();
                    worksheetPart.Worksheet = new DocumentFormat.OpenXml.Spreadsheet.Worksheet(new SheetData());

                    var workbookpart = spreadSheet.WorkbookPart.Workbook;
                    var sheets = workbookpart.GetFirstChild<Sheets>();

                    string relationshipId = spreadSheet.WorkbookPart.GetIdOfPart(worksheetPart);

                    UInt32 sheetId = 1;
                    if (sheets.Elements<Sheet>().Count() > 0)
                    {
                        // The new SheetId is one more than the highest in use; with ids 1 and 2
                        // present, the next is 3.
                        sheetId = sheets.Elements<Sheet>().Select(s => s.SheetId.Value).Max() + 1;
                    }

                    string sheetname = sSheetName;
                    Sheet sheet = new Sheet() { Id = relationshipId, SheetId = sheetId, Name = sheetname };
                    sheets.Append(sheet);

                    workbookpart.Save();

                    spreadSheet.Close();
                }
            }
            catch (Exception ex)
            {

            }

        }
        #endregion
        #region "AddBasicStyles"
        /// <summary>
        /// Adds a few basic cell styles to our stylesheet. These are not in any particular order - read from
        /// the end up to the start to see what they look like
        /// </summary>
        /// <param name="spreadsheet">to SpreadsheetDocument to which the cell styles are added </param>
        /// <returns>bool</returns>
        public static bool AddBasicStyles(SpreadsheetDocument spreadsheet)
        {
            // Fills an empty Stylesheet with one entry in each collection. The collections go in
            // at positions 0 to 5 so they follow the element order the stylesheet schema requires:
            // numbering formats, fonts, fills, borders, cell style formats, cell formats. The
            // single CellFormat at index 0 points at number format 0. The method returns true
            // whether or not an exception was caught.
            try
            {

            Stylesheet stylesheet = spreadsheet.WorkbookPart.WorkbookStylesPart.Stylesheet;
            stylesheet.InsertAt(new NumberingFormats(), 0);
            // The custom format puts the current UI culture's currency symbol, in quotes, after a
            // number with two decimals; with "€" it reads #,##0.00\ "€".
            stylesheet.GetFirstChild<NumberingFormats>().InsertAt(new NumberingFormat()
            {
                NumberFormatId = (UInt32)164,
                FormatCode = @"#,##0.00\ """ + CultureInfo.CurrentUICulture.NumberFormat.CurrencySymbol + @"""",
            },0); 


            stylesheet.InsertAt(new Fonts(), 1);

            stylesheet.GetFirstChild<Fonts>().InsertAt(new Font()
            {
                FontSize = new FontSize() { Val = 11 },
                FontName = new FontName() { Val = @"Calibri" }
            },0);
                                          
            stylesheet.InsertAt(new Fills(), 2);
            Fills fills = stylesheet.GetFirstChild<Fills>(); 

            Fill fill = new Fill();
		
            // PatternType None gives a fill with no pattern; it is the only fill, so FillId 0
            // below refers to it.
            fill.PatternFill = new PatternFill() { PatternType = new EnumValue<PatternValues>() { Value = PatternValues.None } }; 	
            fills.InsertAt(fill,0); 
					
            stylesheet.InsertAt(new Borders(), 3);

            // Border elements without style attributes mean no lines are drawn.
            stylesheet.GetFirstChild<Borders>().InsertAt(new Border()
            {
                LeftBorder = new LeftBorder(),
                RightBorder = new RightBorder(),
                TopBorder = new TopBorder(),
                BottomBorder = new BottomBorder(),
                DiagonalBorder = new DiagonalBorder()
            },0);

            stylesheet.InsertAt(new CellStyleFormats(), 4);
            stylesheet.GetFirstChild<CellStyleFormats>().InsertAt(new CellFormat() 
            { 
                NumberFormatId = 0,
                FontId = 0,
                FillId = 0,
                BorderId = 0 
            },0);

            stylesheet.InsertAt(new CellFormats(), 5);
            stylesheet.GetFirstChild<CellFormats>().InsertAt(new CellFormat()
            {
                FormatId = 0,
                NumberFormatId = 0
            },0);

            stylesheet.Save();
            }
            catch(Exception ex)
            {

            }

            return true;
        }
        #endregion
        #region "InsertValue_Column"

        /// <param name="docName">File name</param>
        /// <param name="nSheet">Sheet number</param>
        /// <param name="nColumn">Column</param>
        /// <param name="nValueType">0 = string, 1 = int or float</param>
        /// <param name="oValue">Value written into each cell</param>
        /// <param name="nCount">Number of cells to write</param>
        /// <param name="nInitalRow">First row; -1 appends after the last row</param>
        public static void InsertValue_Column(string docName, int nSheet, int nColumn, int nValueType, System.Object oValue, int nCount, ref int nInitalRow)
        {
            // Writes the same oValue into nCount consecutive cells of one column and saves once at
            // the end. nInitalRow -1 asks for the row after the last existing one, or row 2 on a
            // sheet with no rows. The chosen start row is passed back, so a next column can begin
            // at the same row. Type 0 stores shared-string text with style 0; type 1 converts to a
            // double and stores a Number with style 1. Example: last row 7 and nCount 3 give rows
            // 8, 9 and 10, and nInitalRow becomes 8.
            int i = 0;
            int nRow = 0;
            int nSheet_Number = 1;

            SpreadsheetDocument spreadsheetDocument = null;
            try
            {
                spreadsheetDocument = SpreadsheetDocument.Open(docName, true);
            }
            catch (Exception ex)
            {
                i = 0;
            }
            using (spreadsheetDocument)
            {
                SharedStringTablePart shareStringPart = null;
                int intSSTID = 0;

                // Get the specific sheet. 
                WorkbookPart wbPart = spreadsheetDocument.WorkbookPart; 

                
                // Declare and instantiate the specified worksheet part. 
                WorksheetPart worksheetPart = null;

                Sheets thesheets = spreadsheetDocument.WorkbookPart.Workbook.GetFirstChild<Sheets>(); 
                foreach (Sheet sht in thesheets)
                {
                    string sName = (string)sht.Name;
                    if (nSheet_Number == nSheet)
                    {
                        
                        worksheetPart = (WorksheetPart)spreadsheetDocument.WorkbookPart.GetPartById(sht.Id);
                        break;
                    }

                    nSheet_Number = nSheet_Number + 1;
                }
 
               DocumentFormat.OpenXml.Spreadsheet.Worksheet worksheet = worksheetPart.Worksheet;
                ExcelAPI.SheetData sheetData = worksheet.GetFirstChild<ExcelAPI.SheetData>();

                string nColumnName = ColumnNameFromIndex((uint)nColumn);
                // I only want to add  the value to the shared string table, if it is a string value.
                if (nValueType == 0)
                {
                    if (spreadsheetDocument.WorkbookPart.GetPartsOfType<SharedStringTablePart>().Count() > 0)
                    {
                        shareStringPart = spreadsheetDocument.WorkbookPart.GetPartsOfType<SharedStringTablePart>().First();
                    }
                    else
                    {
                        shareStringPart = spreadsheetDocument.WorkbookPart.AddNewPart<SharedStringTablePart>();
                    }
                }

                // nRow starts at 0, so the first pass takes nInitalRow and each later pass adds
                // one; after the first pass nInitalRow is no longer -1.
                for (i = 0; i <= nCount - 1; i++)
                {
                    if (nValueType == 0)
                    {
                        // Insert the text into the SharedStringTablePart.
                        intSSTID = InsertSharedStringItem(oValue.ToString(), shareStringPart);
                    }
                   
                       try
                        {
                            if (nInitalRow == -1)
                            {
                                ExcelAPI.Row LastRow = sheetData.Elements<ExcelAPI.Row>().LastOrDefault();
                                if (LastRow == null)
                                {
                                    nInitalRow = i + 2;
                                }
                                else
                                { 
                                   
                                    UInt32Value temp = LastRow.RowIndex; 
                                    if (nInitalRow == -1)
                                    {
                                        nInitalRow = (int)temp.Value +1;
                                    }
                                }
                                nRow = nInitalRow;
                            }
                            else if(nRow == 0)
                            {
                                nRow = nInitalRow;
                            }
                            else
                            {
                                nRow = nRow + 1;
                            }
                        }
                        catch (Exception ex)
                        {
                           
                        }
                        ExcelAPI.Cell cell = InsertCellInWorksheet(nColumnName, (uint)nRow, worksheetPart, worksheet, sheetData);                        

                        if (nValueType == 0)
                        {
                            cell.StyleIndex = 0;
                            cell.CellValue = new ExcelAPI.CellValue(intSSTID.ToString());
                            cell.DataType = new EnumValue<ExcelAPI.CellValues>(ExcelAPI.CellValues.SharedString);
                        }
                        else
                        {
                            if (nValueType == 1)
                            {
                                cell.DataType = new EnumValue<ExcelAPI.CellValues>(ExcelAPI.CellValues.Number);
                                cell.StyleIndex = 1;
                                cell.CellValue = new ExcelAPI.CellValue((string)DoubleValue.FromDouble(System.Convert.ToDouble(oValue)));
                            }
                        }
                    

                    
                }

                spreadsheetDocument.WorkbookPart.Workbook.Save();

                // Close the document.
                spreadsheetDocument.Close();
            }
        }
        #endregion
        #region InsertArray_Column
        /// <summary>
        /// Writes aValues down one column, one cell per item, starting at nInitalRow, and saves
        /// once at the end; Write_Excel_XLSX uses it for every block column. Rows are chosen as in
        /// InsertValue_Column. -1 means the row after the last existing row, or row 2 on an empty
        /// sheet. The resolved start is returned through nInitalRow, and each later item goes one
        /// row further. Type 0 writes shared strings and 1 writes numbers; any other type leaves
        /// the cells created but empty.
        /// </summary>
        public static void InsertArray_Column(string docName, int nSheet, int nColumn, int nValueType, System.Collections.ArrayList aValues, ref int nInitalRow)
        {
            int i = 0;
            int nRow = 0;
            int nSheet_Number = 1;
            // Open the document for editing.
      
            SpreadsheetDocument spreadsheetDocument = null;
            try
            {
                spreadsheetDocument = SpreadsheetDocument.Open(docName, true);
            }
            catch(Exception ex)
            {
                
            }
            using (spreadsheetDocument)
            {
                SharedStringTablePart shareStringPart = null;
                int intSSTID = 0;

                // Get the specific sheet. 
                WorkbookPart wbPart = spreadsheetDocument.WorkbookPart;

                // Declare and instantiate the specified worksheet part. 
                WorksheetPart worksheetPart = null;

                Sheets thesheets = spreadsheetDocument.WorkbookPart.Workbook.GetFirstChild<Sheets>();
                foreach (Sheet sht in thesheets)
                {
                    string sName = (string)sht.Name;
                    if (nSheet_Number == nSheet)
                    {

                        worksheetPart = (WorksheetPart)spreadsheetDocument.WorkbookPart.GetPartById(sht.Id);
                        break;
                    }

                    nSheet_Number = nSheet_Number + 1;
                }

                DocumentFormat.OpenXml.Spreadsheet.Worksheet worksheet = worksheetPart.Worksheet;
                ExcelAPI.SheetData sheetData = worksheet.GetFirstChild<ExcelAPI.SheetData>();

                string nColumnName = ColumnNameFromIndex((uint)nColumn);
                // I only want to add  the value to the shared string table, if it is a string value.
                if (nValueType == 0)
                {
                    if (spreadsheetDocument.WorkbookPart.GetPartsOfType<SharedStringTablePart>().Count() > 0)
                    {
                        shareStringPart = spreadsheetDocument.WorkbookPart.GetPartsOfType<SharedStringTablePart>().First();
                    }
                    else
                    {
                        shareStringPart = spreadsheetDocument.WorkbookPart.AddNewPart<SharedStringTablePart>();
                    }
                }

                // Example: the Threaded sheet holds only the header row, so the first column of a
                // block resolves -1 to 2 and writes rows 2, 3 and 4 for three items. The next
                // column gets 2 back through nInitalRow and fills the same rows.
                for (i = 0; i <= aValues.Count - 1; i++)
                {
                    if (nValueType == 0)
                    {
                        // Insert the text into the SharedStringTablePart.
                        intSSTID = InsertSharedStringItem(aValues[i].ToString(), shareStringPart);
                    }

                    try
                    {
                        if (nInitalRow == -1)
                        {
                            ExcelAPI.Row LastRow = sheetData.Elements<ExcelAPI.Row>().LastOrDefault();
                            if (LastRow == null)
                            {
                                nInitalRow = i + 2;
                            }
                            else
                            {
                                UInt32Value temp = LastRow.RowIndex; 
                                if (nInitalRow == -1)
                                {
                                    nInitalRow = (int)temp.Value + 1;
                                }
                            }
                            nRow = nInitalRow;
                        }
                        else if (nRow == 0)
                        {
                            nRow = nInitalRow;
                        }
                        else
                        {
                            nRow = nRow + 1;
                        }
                    }
                    catch (Exception ex)
                    {

                    }

                    ExcelAPI.Cell cell = InsertCellInWorksheet(nColumnName, (uint)nRow, worksheetPart, worksheet, sheetData);

                    if (nValueType == 0)
                    {
                        cell.StyleIndex = 0;
                        cell.CellValue = new ExcelAPI.CellValue(intSSTID.ToString());
                        cell.DataType = new EnumValue<ExcelAPI.CellValues>(ExcelAPI.CellValues.SharedString);
                    }
                    else
                    {
                        if (nValueType == 1)
                        {
                            cell.CellValue = new ExcelAPI.CellValue((string)DoubleValue.FromDouble(System.Convert.ToDouble(aValues[i])));
                            cell.DataType = new EnumValue<ExcelAPI.CellValues>(ExcelAPI.CellValues.Number);
                        }
                    }
                }

                spreadsheetDocument.WorkbookPart.Workbook.Save();

                // Close the document.
                spreadsheetDocument.Close();
            }
        }
        #endregion 
        #region "Write_Excel_XLSX"
        /// <summary>
        /// Writes one block of rows to sheet nSheet of the workbook for sUnit, creating that
        /// workbook first if this run has not done so yet. The table name is the last '_' part of
        /// the file name. Its membership in the metric or inch lists decides the extension appended
        /// to sFileName, which is passed by ref and changed in place. InsertArray_Column writes
        /// each non-empty column list; the first call resolves the start row and the others reuse
        /// it, so all columns of the block share rows.
        /// </summary>
        private static void Write_Excel_XLSX(int nSheet, string sUnit, ArrayList aColumn1, ArrayList aColumn2, ArrayList aColumn3, ArrayList aColumn4, ArrayList aColumn5, ArrayList aColumn7, ArrayList aColumn8, ArrayList aColumn9, ArrayList aColumn10, ArrayList aColumn11, ArrayList aColumn12, ArrayList aColumn13, ArrayList aColumn14, ArrayList aColumn15, ref string sFileName, int nSheetName, ref bool bInchFile, ref bool bMetricFile, ref string sMsg)
        {
            string[] sMetric = { "BSI", "DIN", "ISO", "JIS", "KS", "IS", "AS", "HASCO" };
            string[] sMetricExtra = { "Helicoil", "ANSI" };

            string[] sInch = { "DME", "PCS", "Progressive", "Superior" };
            string[] sInchnExtra = { "Helicoil", "ANSI" };
            int i;
            bool bFailed = false;
            int nCol = 1;
            int nRow = 1;
            string sTemp = "";

            int nType = 0;

            string s_Table_Name;

            // Example: "C:\out\Holes_DIN" gives "Holes_DIN" after the '\' split, "Holes_DIN" again
            // after the '.' split since it has no dot, and "DIN" after the '_' split.
            s_Table_Name = sFileName.Split('\\').Last();
            s_Table_Name = s_Table_Name.ToString().Split('.').Last();
            s_Table_Name = s_Table_Name.ToString().Split('_').Last();

            // For "mm", a standard table name gets ".xlsx", and Helicoil or ANSI get
            // "_Metric.xlsx". The name, plus "_mm" for those two, is recorded in
            // DBUtils.mapDataBaseNames if absent. A name in neither list gets no extension, and
            // the checks below then use the bare path. Example: "...\Holes_Helicoil" becomes
            // "...\Holes_Helicoil_Metric.xlsx" with key "Helicoil_mm".
            if (sUnit.ToLower() == "mm")
            {
                for (i = 0; i < sMetric.Length; i++)
                {
                    if (s_Table_Name == sMetric[i])
                    {
                        sFileName = sFileName + ".xlsx";
                        if (!DBUtils.mapDataBaseNames.ContainsKey(s_Table_Name))
                        {
                            DBUtils.mapDataBaseNames.Add(s_Table_Name, Path.GetFileName(sFileName));
                        }
                    }
                }
                for (i = 0; i < sMetricExtra.Length; i++)
                {
                    if (s_Table_Name == sMetricExtra[i])
                    {
                        sFileName = sFileName + "_Metric.xlsx";
                        if (!DBUtils.mapDataBaseNames.ContainsKey(s_Table_Name + "_mm"))
                        {
                            DBUtils.mapDataBaseNames.Add(s_Table_Name + "_mm", Path.GetFileName(sFileName));
                        }
                    }
                }

                // Only the first block of a unit in a run checks for the file and creates it. An
                // existing file is not overwritten: the first such call prints and returns a
                // message, which the caller logs as a failure. Later calls return silently because
                // metricFileFlagOutput is already 1. A missing file is built from the template
                // when one was found, otherwise from scratch; a creation failure returns with a
                // message and sets bIsCreateXLSX.
                if (!bMetricFile)
                {

                    if(System.IO.File.Exists(sFileName))
                    {
                        if (metricFileFlagOutput == 0)
                        {
                            metricFileFlagOutput = 1;
                            sMsg = sFileName + ": File already exists.";
                            System.Console.WriteLine(sMsg);
                            return;
                        }
                        else if (metricFileFlagOutput == 1)
                        {
                            return;
                        }

                    }
                    else
                    {
                        if (metricFileFlagOutput == 0)
                        {
                            System.Console.WriteLine("Metric file path: {0}", sFileName);
                            metricFileFlagOutput = 1;
                        }
                        if (bHoleTemplate_Found)
                        {
                            CreateFile_From_Template(ref sFileName, ref bFailed, ref sMsg);
                            if (bFailed)
                            {
                                sMsg = "Problem trying to create database file template.  " + sMsg;
                                bIsCreateXLSX = bFailed;
                                return;
                            }
                        }
                        else
                        {
                            CreateFile_From_Scratch(sFileName, ref bFailed, ref sMsg);
                            if (bFailed)
                            {
                                sMsg = "Problem trying to create database file from scratch.  " + sMsg;
                                bIsCreateXLSX = bFailed;

                                return;
                            }
                        }
                    }
                }
                // Set after a creation that did not fail, or when it was already set, so later
                // metric blocks skip the checks and append.
                bMetricFile = true;
            }
            else if (sUnit.ToLower() == "inch")
            {
                // The inch branch mirrors the metric one, with its own name list, the "_Inch.xlsx"
                // suffix, the "_in" key suffix and inchFileFlagOutput.
                for (i = 0; i < sInch.Length; i++)
                {
                    if (s_Table_Name == sInch[i])
                    {
                        sFileName = sFileName + ".xlsx";
                        if (!DBUtils.mapDataBaseNames.ContainsKey(s_Table_Name))
                        {
                            DBUtils.mapDataBaseNames.Add(s_Table_Name, Path.GetFileName(sFileName));
                        }
                    }
                }
                for (i = 0; i < sInchnExtra.Length; i++)
                {
                    if (s_Table_Name == sInchnExtra[i])
                    {
                        sFileName = sFileName + "_Inch.xlsx";
                        if (!DBUtils.mapDataBaseNames.ContainsKey(s_Table_Name + "_in"))
                        {
                            DBUtils.mapDataBaseNames.Add(s_Table_Name + "_in", Path.GetFileName(sFileName));
                        }
                    }
                }

                if (!bInchFile)
                {
                    if (File.Exists(sFileName))
                    {
                        if (inchFileFlagOutput == 0)
                        {
                            inchFileFlagOutput = 1;
                            sMsg = sFileName + ": File already exists.";
                            System.Console.WriteLine(sMsg);
                            return;
                        }
                        else if (inchFileFlagOutput == 1)
                        {
                            return;
                        }
                    }

                    else
                    {
                        if (inchFileFlagOutput == 0)
                        {
                            System.Console.WriteLine("Inch file path : {0}", sFileName);
                            inchFileFlagOutput = 1;
                        }
                        if (bHoleTemplate_Found)
                        {
                            CreateFile_From_Template(ref sFileName, ref bFailed, ref sMsg);
                            if (bFailed)
                            {
                                sMsg = "Problem trying to create database file template.  " + sMsg;
                                bIsCreateXLSX = bFailed;
                                return;
                            }
                        }
                        else
                        {
                            CreateFile_From_Scratch(sFileName, ref bFailed, ref sMsg);
                            if (bFailed)
                            {
                                sMsg = "Problem trying to create database file from scratch.  " + sMsg;
                                bIsCreateXLSX = bFailed;

                                return;
                            }
                        }
                    }
                }
                bInchFile = true;
            }
            // The unit text, "inch" or "mm", goes into A1 of sheet 2 (Units); every call rewrites
            // the same cell.
            nRow = 1;
            nCol = 1;
            try
            {
                sTemp = sUnit.ToLower();
                nType = 0;
                InsertValue(sFileName, 2, nCol, nRow, nType, sTemp, 0, 0.0);
            }
            catch (Exception ex)
            {

            }
            try
            {
                // -1 makes the first written column find the next free row; InsertArray_Column
                // returns that row through nRow, so the columns written after it start on the same
                // row.
                nRow = -1;
                try
                {

                    // Each column has its own try, so a failing column, such as one holding a
                    // number that does not parse, does not stop the other columns from being
                    // written.
                    if (aColumn1.Count > 0)
                    {
                        nCol = 1;
                        nType = 0;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn1, ref nRow);
                    }

                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn2.Count > 0)
                    {
                        nCol = 2;
                        nType = 0;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn2, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn3.Count > 0)
                    {
                        nCol = 3;
                        nType = 0;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn3, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn4.Count > 0)
                    {
                        nCol = 4;
                        // Column 4 is the numeric Hole Diameter on the Simple sheet (3) and the
                        // text Size on the Threaded sheet (4); for any other sheet, nType keeps
                        // the 0 set for column 3.
                        if (nSheet == 3)
                        {
                            nType = 1;
                        }
                        else if (nSheet == 4)
                        {
                            nType = 0;
                        }
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn4, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }

                try
                {
                    if (aColumn5.Count > 0)
                    {
                        nCol = 5;
                        // Column 5 is the numeric nominal diameter. After writing, each value is
                        // added to the metric or inch diameter list if not already there; those
                        // lists later feed the Simple sheet. Contains compares the text, so "10"
                        // and "10.0" count as two diameters. Simple-sheet calls pass an empty
                        // column 5, so only threaded blocks add diameters.
                        nType = 1;
                     

                       
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn5, ref nRow);

                        for (int i1 = 0; i1 <= aColumn5.Count - 1; i1++)
                        {
                            // Metric
                            if (sUnit.ToLower() == "mm")
                            {
                                if (!System.Convert.ToBoolean(aMetricSimpleDia.Contains(aColumn5[i1])))
                                {
                                    aMetricSimpleDia.Add(aColumn5[i1]);
                                }
                            }
    
                            // Standard
                            else if (sUnit.ToLower() == "inch")
                            {
                                if (!System.Convert.ToBoolean(aStandardSimpleDia.Contains(aColumn5[i1])))
                                {
                                    aStandardSimpleDia.Add(aColumn5[i1]);
                                }
                            }

                            

                        }
                    }



                }
                catch (Exception ex)
                {
                    System.Console.WriteLine(ex.Message);
                }

                try
                {
                    if (aColumn7.Count > 0)
                    {
                        // Columns 7 to 13 are numeric: the minor diameters, the pipe diameters,
                        // the lengths and the thread height. A block that does not use a column
                        // passes an empty list, and that column is skipped.
                        nCol = 7;
                        nType = 1;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn7, ref nRow);
                    }

                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn8.Count > 0)
                    {
                        nCol = 8;
                        nType = 1;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn8, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn9.Count > 0)
                    {
                        nCol = 9;
                        nType = 1;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn9, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn10.Count > 0)
                    {
                        nCol = 10;
                        nType = 1;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn10, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn11.Count > 0)
                    {
                        nCol = 11;
                        nType = 1;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn11, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn12.Count > 0)
                    {
                        nCol = 12;
                        nType = 1;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn12, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn13.Count > 0)
                    {
                        nCol = 13;
                        nType = 1;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn13, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn14.Count > 0)
                    {
                        // Columns 14 and 15, the external and internal thread types, are written
                        // as text.
                        nCol = 14;
                        nType = 0;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn14, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
                try
                {
                    if (aColumn15.Count > 0)
                    {
                        nCol = 15;
                        nType = 0;
                        InsertArray_Column(sFileName, nSheet, nCol, nType, aColumn15, ref nRow);
                    }
                }
                catch (Exception ex)
                {

                }
            }
            catch (Exception ex)
            {

            }

            // Forces a garbage collection after each block write.
            CleanupObjects();
        }
        #endregion
        #region "CleanupObjects"
        //Stop the referencing hold to Excel 
        public static void CleanupObjects()
        {
            // Runs two full collections, each followed by a wait for finalizers, so objects kept
            // alive only until their finalizer ran can be reclaimed in the second pass. Any
            // exception is ignored.
            try
            {
                GC.Collect(GC.MaxGeneration);
                GC.WaitForPendingFinalizers();
                GC.Collect(GC.MaxGeneration);
                GC.WaitForPendingFinalizers();
            }
            catch (Exception ex)
            {
                 
            }
        }
        #endregion 
        #region "Write_Out_File_Data"
        /// <summary>
        /// Turns the checked lines into block writes. It builds the extensionless output path and
        /// asks before replacing an existing workbook of that name. Then it walks the lines: unit
        /// markers reset the column lists and set sUnit, data lines fill the lists, and each end
        /// marker sends the collected rows to Write_Excel_XLSX with a thread type code and sub
        /// type, then logs the outcome. After all lines, the distinct diameters go to the Simple
        /// sheet, metric first and then inch. The overwrite branch and the first-time branch run
        /// the same loop.
        /// </summary>
        private static void Write_Out_File_Data(ref string sOriginalFile_Name, ref ArrayList aData, ref bool bFailure, ref string outDirPath, ref string excelFileName)
        {
            string sSheet = null;
            System.Windows.Forms.DialogResult result = System.Windows.Forms.DialogResult.Yes; 

            string sErrorMessage = null;
            ArrayList aSheets = new ArrayList();
            int nCount = 0;
            int i = 0;

            string[] strSplitLine = null;

            bool bStandard = false;
            bool bMetric = false;
            // bStraight starts true and is checked before bTapered, so data lines before any pipe
            // marker are read as five-field rows, the same form used for standard thread rows
            // inside a unit block.
            bool bStraight = true;
            bool bTapered = false;

            string[] fileList;
            string file_path;
            string file_ext;

            int nSheet = 3;
            ArrayList aNominalThreadDiameter = new ArrayList();
            ArrayList aInternalMinorD = new ArrayList();
            ArrayList aExternalMinorD = new ArrayList();
            ArrayList aSize = new ArrayList();
            ArrayList aThreadFamily = new ArrayList();
            ArrayList aThreadType = new ArrayList();
            ArrayList aSubType = new ArrayList();
            ArrayList aSimpleThread_Fit = new ArrayList();

            aNominalThreadDiameter.Clear();
            aInternalMinorD.Clear();
            aExternalMinorD.Clear();
            aSize.Clear();
            aThreadFamily.Clear();
            aThreadType.Clear();
            aSubType.Clear();
            aSimpleThread_Fit.Clear();
            ArrayList aEmpty = new ArrayList();
            aEmpty.Clear();
            ArrayList aHeader = new ArrayList();
            aHeader.Clear();
            ArrayList aLengthExternal = new ArrayList();
            aLengthExternal.Clear();
            ArrayList aInsidePipeDiameter = new ArrayList();
            aInsidePipeDiameter.Clear();
            ArrayList aLengthInternal = new ArrayList();
            aLengthInternal.Clear();
            ArrayList aThreadHeight = new ArrayList();
            aThreadHeight.Clear();
            ArrayList aThreadTypeExternal = new ArrayList();
            aThreadTypeExternal.Clear();
            ArrayList aThreadTypeInternal = new ArrayList();
            aThreadTypeInternal.Clear();
            // The diameter lists are static and filled during the block writes below, so they are
            // cleared here before the first block.
            aMetricSimpleDia.Clear();
            aStandardSimpleDia.Clear();
            string outputPath = null;
            string bkpoutputPath = null;
            string sOutputFile_Name = null;

            try
            {
                sOutputFile_Name = excelFileName;
                // The suffix comes from standardName: null adds none, "HASCOM" adds "_HASCO",
                // "HCOILMM" or "HCOILIN" add "_Helicoil", "AI" adds "_ANSI", and any other name
                // adds "_" plus the name. Example: "DIN" with excelFileName "Holes" gives
                // "...\Holes_DIN".
                if (standardName == null)
                {
                    outputPath = outDirPath + @"\" + sOutputFile_Name;
                    // bkpoutputPath keeps the extensionless path because Write_Excel_XLSX appends
                    // the extension to outputPath by ref; outputPath is reset from it after every
                    // block.
                    bkpoutputPath = outputPath;
                }
                else if(standardName == "HASCOM")
                {
                    outputPath = outDirPath + @"\" + sOutputFile_Name + "_HASCO";
                    bkpoutputPath = outputPath;
                }
                else if (standardName == "HCOILMM" || standardName == "HCOILIN")
                {
                    outputPath = outDirPath + @"\" + sOutputFile_Name + "_Helicoil";
                    bkpoutputPath = outputPath;
                }
                else if (standardName == "AI")
                {
                    outputPath = outDirPath + @"\" + sOutputFile_Name + "_ANSI";
                    bkpoutputPath = outputPath;
                }
                else
                {
                    outputPath = outDirPath + @"\" + sOutputFile_Name + "_" + standardName;
                    bkpoutputPath = outputPath;
                }
            }
            catch (Exception ex)
            {
                bFailure = true;
                return;
            }


            string filepath = null;

            filepath = outDirPath;

            // Only .xlsx files directly in outDirPath are checked. A match needs the path without
            // its extension to equal outputPath exactly, case included. "Holes_DIN.xlsx" matches
            // "...\Holes_DIN", but "Holes_Helicoil_Metric.xlsx" does not match
            // "...\Holes_Helicoil".
            fileList = Directory.GetFiles(filepath, "*.xlsx");

            string messageBoxCS = null;
            string stemp2 = null;

            foreach (string fileSys in fileList)
            {
                file_ext = System.IO.Path.GetExtension(fileSys);

                file_path = System.IO.Path.ChangeExtension(fileSys, null);
                if (outputPath == file_path)
                {
                        stemp2 = file_path;

                        if (!DBUtils.mapDataBaseNames.ContainsKey(standardName))
                        {
                            // The file name recorded here has no extension, because outputPath has
                            // none at this point.
                            DBUtils.mapDataBaseNames.Add(standardName, Path.GetFileName(outputPath));
                        }

                        messageBoxCS = Path.GetFileName(outputPath) + file_ext + " file already exists. Do you want to overwrite it?";
                    
                    
                }
            }
            if (stemp2 != null)
            {
                // Yes deletes the existing workbook and goes on to write a new one; No deletes the
                // input text file named by sOriginalFile_Name and returns without writing.
                result = System.Windows.Forms.MessageBox.Show(messageBoxCS, "Solid Edge 2022", System.Windows.Forms.MessageBoxButtons.YesNo);

                if (result == System.Windows.Forms.DialogResult.Yes)//we pressed YES so the existing file is overwritten
                {
                    try
                    {
                        // A failed delete ends the conversion with bFailure set, which
                        // ConvertHolestxtToXlsxFile logs.
                        File.Delete(stemp2 + ".xlsx");
                    }
                    catch (Exception ex)
                    {
                        bFailure = true;
                        return;
                    }
                    nSheet = 3;
                    for (nCount = 0; nCount < aData.Count; nCount++)
                    {
                        sSheet = aData[nCount].ToString().Trim();
                        if (!sSheet.StartsWith(@"\"))
                        {
                            if (sSheet.ToLower() == "beginstraightpipe")
                            {
                                bStraight = true;
                            }
                            else if (sSheet.ToLower() == "endstraightpipe")
                            {
                                // Straight pipe rows go to sheet 4 with thread type "2" and sub
                                // type "Straight Pipe Thread", one entry per collected thread
                                // family, so all columns have equal length. The lists are cleared
                                // afterwards so the next block starts empty.
                                bStraight = false;
                                nSheet = 3;

                                aThreadType.Clear();
                                aSubType.Clear();
                                for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                {
                                    aThreadType.Add("2");
                                }

                                for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                {
                                    aSubType.Add("Straight Pipe Thread");
                                }

                                // The argument order maps lists to columns: 1 type, 2 sub type, 3
                                // family, 4 size, 5 nominal diameter, 7 and 8 the internal and
                                // external minor diameters. Column 9 gets the empty list, and
                                // columns 10 to 15 take the tapered values, which straight rows
                                // leave empty.
                                Write_Excel_XLSX(4, sUnit, aThreadType, aSubType, aThreadFamily, aSize, aNominalThreadDiameter, aInternalMinorD, aExternalMinorD, aEmpty, aLengthExternal, aInsidePipeDiameter, aLengthInternal, aThreadHeight, aThreadTypeExternal, aThreadTypeInternal, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                                // A message from Write_Excel_XLSX, such as the file already
                                // existing, marks the block as failed; otherwise the block is
                                // logged as converted to the path with its extension. Identical
                                // messages from several blocks are kept once.
                                if (sErrorMessage != null)
                                {
                                    Add_Msg_To_Array(ref aFailed_LogInfo, sOriginalFile_Name + " - failed to be converted.  " + sErrorMessage);
                                    sErrorMessage = null;
                                }
                                else
                                {
                                    Add_Msg_To_Array(ref aPassed_LogInfo, sOriginalFile_Name + " has been converted to " + outputPath);
                                }
                                outputPath = bkpoutputPath;
                                aNominalThreadDiameter.Clear();
                                aInternalMinorD.Clear();
                                aExternalMinorD.Clear();
                                aSize.Clear();
                                aThreadFamily.Clear();
                                aLengthExternal.Clear();
                                aInsidePipeDiameter.Clear();
                                aLengthInternal.Clear();
                                aThreadHeight.Clear();
                                aThreadTypeExternal.Clear();
                                aThreadTypeInternal.Clear();

                            }
                            else if (sSheet.ToLower() == "begintaperpipe")
                            {
                                bTapered = true;
                            }
                            else if (sSheet.ToLower() == "endtaperpipe")
                            {
                                // Tapered rows get thread type "3" and sub type "Tapered Pipe
                                // Thread". Their nominal diameter goes to column 9, Outside Pipe
                                // Diameter, while columns 4, 5, 7 and 8 get the empty list, so
                                // tapered rows carry no size, nominal diameter or minor diameters.
                                bTapered = false;
                                nSheet = 3;

                                aThreadType.Clear();
                                aSubType.Clear();
                                for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                {
                                    aThreadType.Add("3");
                                }

                                for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                {
                                    aSubType.Add("Tapered Pipe Thread");
                                }

                                Write_Excel_XLSX(4, sUnit, aThreadType, aSubType, aThreadFamily, aEmpty, aEmpty, aEmpty, aEmpty, aNominalThreadDiameter, aLengthExternal, aInsidePipeDiameter, aLengthInternal, aThreadHeight, aThreadTypeExternal, aThreadTypeInternal, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                                if (sErrorMessage != null)
                                {
                                    Add_Msg_To_Array(ref aFailed_LogInfo, sOriginalFile_Name + " - failed to be converted.  " + sErrorMessage);
                                    sErrorMessage = null;
                                }
                                else
                                {
                                    Add_Msg_To_Array(ref aPassed_LogInfo, sOriginalFile_Name + " has been converted to " + outputPath);
                                }
                                outputPath = bkpoutputPath;
                                aNominalThreadDiameter.Clear();
                                aInternalMinorD.Clear();
                                aExternalMinorD.Clear();
                                aSize.Clear();
                                aThreadFamily.Clear();
                                aLengthExternal.Clear();
                                aInsidePipeDiameter.Clear();
                                aLengthInternal.Clear();
                                aThreadHeight.Clear();
                                aThreadTypeExternal.Clear();
                                aThreadTypeInternal.Clear();

                            }
                            else if (sSheet.ToLower() == "begininch")
                            {
                                // BeginInch sets the unit for the following blocks and clears the
                                // column lists; aThreadType and aSubType are rebuilt at each end
                                // marker instead.
                                bStandard = true;
                                sUnit = "inch";
                                aNominalThreadDiameter.Clear();
                                aInternalMinorD.Clear();
                                aExternalMinorD.Clear();
                                aSize.Clear();
                                aThreadFamily.Clear();
                                aLengthExternal.Clear();
                                aInsidePipeDiameter.Clear();
                                aLengthInternal.Clear();
                                aThreadHeight.Clear();
                                aThreadTypeExternal.Clear();
                                aThreadTypeInternal.Clear();

                            }
                            else
                            {
                                if (sSheet.ToLower() == "endinch")
                                {
                                    // EndInch writes standard threads (type "1", "Standard
                                    // Thread") only when at least one row was collected and the
                                    // five straight-row lists have equal counts; otherwise the
                                    // block is dropped without a log entry.
                                    if (aNominalThreadDiameter.Count > 0 && aNominalThreadDiameter.Count == aInternalMinorD.Count && aNominalThreadDiameter.Count == aExternalMinorD.Count && aNominalThreadDiameter.Count == aSize.Count && aNominalThreadDiameter.Count == aThreadFamily.Count)
                                    {
                                        nSheet = 3;

                                        aThreadType.Clear();
                                        aSubType.Clear();
                                        for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                        {
                                            aThreadType.Add("1");
                                        }

                                        for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                        {
                                            aSubType.Add("Standard Thread");
                                        }

                                        Write_Excel_XLSX(4, sUnit, aThreadType, aSubType, aThreadFamily, aSize, aNominalThreadDiameter, aInternalMinorD, aExternalMinorD, aEmpty, aLengthExternal, aInsidePipeDiameter, aLengthInternal, aThreadHeight, aThreadTypeExternal, aThreadTypeInternal, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                                        if (sErrorMessage != null)
                                        {
                                            Add_Msg_To_Array(ref aFailed_LogInfo, sOriginalFile_Name + " - failed to be converted.  " + sErrorMessage);
                                            sErrorMessage = null;
                                        }
                                        else
                                        {
                                            Add_Msg_To_Array(ref aPassed_LogInfo, sOriginalFile_Name + " has been converted to " + outputPath);
                                        }
                                        outputPath = bkpoutputPath;
                                    }
                                    if (bStandard == true)
                                    {
                                        bStandard = false;
                                    }
                                }
                                if (sSheet.ToLower() == "endmetric")
                                {
                                    // For EndMetric the count check only sets nSheet; the write to
                                    // sheet 4 happens either way, even for an empty block.
                                    // Write_Excel_XLSX then skips the empty columns but still
                                    // checks or creates the file and writes the unit.
                                    if (aNominalThreadDiameter.Count > 0 && aNominalThreadDiameter.Count == aInternalMinorD.Count && aNominalThreadDiameter.Count == aExternalMinorD.Count && aNominalThreadDiameter.Count == aSize.Count && aNominalThreadDiameter.Count == aThreadFamily.Count)
                                    {
                                        nSheet = 3;
                                    }

                                    aThreadType.Clear();
                                    aSubType.Clear();
                                    for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                    {
                                        aThreadType.Add("1");
                                    }
                                    
                                    for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                    {
                                        aSubType.Add("Standard Thread");
                                    }

                                    Write_Excel_XLSX(4, sUnit, aThreadType, aSubType, aThreadFamily, aSize, aNominalThreadDiameter, aInternalMinorD, aExternalMinorD, aEmpty, aLengthExternal, aInsidePipeDiameter, aLengthInternal, aThreadHeight, aThreadTypeExternal, aThreadTypeInternal, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                                    if (sErrorMessage != null)
                                    {
                                        Add_Msg_To_Array(ref aFailed_LogInfo, sOriginalFile_Name + " - failed to be converted.  " + sErrorMessage);
                                        sErrorMessage = null;
                                    }
                                    else
                                    {
                                        Add_Msg_To_Array(ref aPassed_LogInfo, sOriginalFile_Name + " has been converted to " + outputPath);
                                    }
                                    outputPath = bkpoutputPath;
                                    if (bMetric)
                                    {
                                        bMetric = false;
                                    }
                                }
                                // BeginMetric mirrors BeginInch with unit "mm". Any line that
                                // reaches the else below is split on ';', and that includes
                                // "endinch" and "endmetric" lines after they have been handled
                                // above.
                                if (sSheet.ToLower() == "beginmetric")
                                {
                                    bMetric = true;
                                    sUnit = "mm";
                                    aNominalThreadDiameter.Clear();
                                    aInternalMinorD.Clear();
                                    aExternalMinorD.Clear();
                                    aSize.Clear();
                                    aThreadFamily.Clear();
                                    aLengthExternal.Clear();
                                    aInsidePipeDiameter.Clear();
                                    aLengthInternal.Clear();
                                    aThreadHeight.Clear();
                                    aThreadTypeExternal.Clear();
                                    aThreadTypeInternal.Clear();

                                }
                                else
                                {
                                    // A straight row has five fields: nominal diameter; internal
                                    // minor; external minor; size; thread family. Example:
                                    // "10;8.2;8.1;M10;ISO" gives E=10, G=8.2, H=8.1, D=M10 and
                                    // C=ISO on the Threaded sheet. Lines with any other field
                                    // count are set aside in aHeader and not written.
                                    strSplitLine = sSheet.Split(';');

                                    try
                                    {
                                        if (bStraight)
                                        {
                                            if (strSplitLine.Length != 5)
                                            {
                                                aHeader.Add(strSplitLine);
                                            }
                                            else
                                            {
                                                aNominalThreadDiameter.Add(strSplitLine[0].Trim());
                                                aInternalMinorD.Add(strSplitLine[1].Trim());
                                                aExternalMinorD.Add(strSplitLine[2].Trim());
                                                aSize.Add(strSplitLine[3].Trim());
                                                aThreadFamily.Add(strSplitLine[4].Trim());
                                            }
                                        }
                                        else if (bTapered)
                                        {
                                            // A tapered row has eight fields: nominal diameter;
                                            // external length; inside pipe diameter; internal
                                            // length; thread height; external thread type;
                                            // internal thread type; thread family. aSize receives
                                            // the sixth field, the external thread type, which
                                            // keeps the list counts equal.
                                            if (strSplitLine.Length != 8)
                                            {
                                                aHeader.Add(strSplitLine);
                                            }
                                            else
                                            {
                                                aNominalThreadDiameter.Add(strSplitLine[0].Trim());
                                                aLengthExternal.Add(strSplitLine[1].Trim());
                                                aInsidePipeDiameter.Add(strSplitLine[2].Trim());
                                                aLengthInternal.Add(strSplitLine[3].Trim());
                                                aThreadHeight.Add(strSplitLine[4].Trim());
                                                aThreadTypeExternal.Add(strSplitLine[5].Trim());
                                                aThreadTypeInternal.Add(strSplitLine[6].Trim());
                                                aThreadFamily.Add(strSplitLine[7].Trim());
                                                aSize.Add(strSplitLine[5].Trim());

                                            }

                                        }
                                    }
                                    catch (Exception ex)
                                    {

                                    }
                                }
                            }
                        }
                    }
                    // The distinct diameters gathered from column 5 become Simple sheet rows: sub
                    // type "Nominal Thread dia.", the diameter as size text, fit "Exact", and the
                    // same diameter as the numeric hole diameter.
                    if (aMetricSimpleDia.Count > 0)
                    {
                        sUnit = "mm";
                        nSheet = 2;

                        outputPath = bkpoutputPath;
                        aSimpleThread_Fit.Clear();
                        aSubType.Clear();
                        for (i = 0; i <= aMetricSimpleDia.Count - 1; i++)
                        {
                            aSubType.Add("Nominal Thread dia.");
                        }
                        for (i = 0; i <= aMetricSimpleDia.Count - 1; i++)
                        {
                            aSimpleThread_Fit.Add("Exact");
                        }

                        // Order for sheet 3: column 1 sub type, 2 size, 3 fit, 4 hole diameter.
                        // Column 4 is written as a number because nSheet is 3, and column 5 gets
                        // the empty list, so no diameters are collected again.
                        Write_Excel_XLSX(3, sUnit, aSubType, aMetricSimpleDia, aSimpleThread_Fit, aMetricSimpleDia, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                    }
                    if (aStandardSimpleDia.Count > 0)
                    {
                        sUnit = "inch";
                        nSheet = 2;

                        outputPath = bkpoutputPath;
                        aSimpleThread_Fit.Clear();
                        aSubType.Clear();
                        for (i = 0; i <= aStandardSimpleDia.Count - 1; i++)
                        {
                            aSubType.Add("Nominal Thread dia.");
                        }
                        for (i = 0; i <= aStandardSimpleDia.Count - 1; i++)
                        {
                            aSimpleThread_Fit.Add("Exact");
                        }

                        Write_Excel_XLSX(3, sUnit, aSubType, aStandardSimpleDia, aSimpleThread_Fit, aStandardSimpleDia, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                    }
                }
                else
                {
                    // The dialog offers only Yes and No, so this branch runs for No.
                    if (result == System.Windows.Forms.DialogResult.No)
                    {
                        File.Delete(sOriginalFile_Name);
                        return;
                    }
                }
            }
            else//file create from scratch
            {
                // No workbook of this name exists in outDirPath, so the same line loop runs
                // without asking.
                nSheet = 3;
                for (nCount = 0; nCount < aData.Count; nCount++)
                {
                    sSheet = aData[nCount].ToString().Trim();
                    if (!sSheet.StartsWith(@"\"))
                    {
                        if (sSheet.ToLower() == "beginstraightpipe")
                        {
                            bStraight = true;
                        }
                        else if (sSheet.ToLower() == "endstraightpipe")
                        {
                            bStraight = false;
                            nSheet = 3;

                            aThreadType.Clear();
                            aSubType.Clear();
                            for (i = 0; i <= aThreadFamily.Count - 1; i++)
                            {
                                aThreadType.Add("2");
                            }

                            for (i = 0; i <= aThreadFamily.Count - 1; i++)
                            {
                                aSubType.Add("Straight Pipe Thread");
                            }

                            Write_Excel_XLSX(4, sUnit, aThreadType, aSubType, aThreadFamily, aSize, aNominalThreadDiameter, aInternalMinorD, aExternalMinorD, aEmpty, aLengthExternal, aInsidePipeDiameter, aLengthInternal, aThreadHeight, aThreadTypeExternal, aThreadTypeInternal, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                            if (sErrorMessage != null)
                            {
                                Add_Msg_To_Array(ref aFailed_LogInfo, sOriginalFile_Name + " - failed to be converted.  " + sErrorMessage);
                                sErrorMessage = null;
                            }
                            else
                            {
                                Add_Msg_To_Array(ref aPassed_LogInfo, sOriginalFile_Name + " has been converted to " + outputPath);
                            }
                            outputPath = bkpoutputPath;
                            aNominalThreadDiameter.Clear();
                            aInternalMinorD.Clear();
                            aExternalMinorD.Clear();
                            aSize.Clear();
                            aThreadFamily.Clear();
                            aLengthExternal.Clear();
                            aInsidePipeDiameter.Clear();
                            aLengthInternal.Clear();
                            aThreadHeight.Clear();
                            aThreadTypeExternal.Clear();
                            aThreadTypeInternal.Clear();

                        }
                        else if (sSheet.ToLower() == "begintaperpipe")
                        {
                            bTapered = true;
                        }
                        else if (sSheet.ToLower() == "endtaperpipe")
                        {
                            bTapered = false;
                            nSheet = 3;

                            aThreadType.Clear();
                            aSubType.Clear();
                            for (i = 0; i <= aThreadFamily.Count - 1; i++)
                            {
                                aThreadType.Add("3");
                            }

                            for (i = 0; i <= aThreadFamily.Count - 1; i++)
                            {
                                aSubType.Add("Tapered Pipe Thread");
                            }

                            Write_Excel_XLSX(4, sUnit, aThreadType, aSubType, aThreadFamily, aEmpty, aEmpty, aEmpty, aEmpty, aNominalThreadDiameter, aLengthExternal, aInsidePipeDiameter, aLengthInternal, aThreadHeight, aThreadTypeExternal, aThreadTypeInternal, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                            if (sErrorMessage != null)
                            {
                                Add_Msg_To_Array(ref aFailed_LogInfo, sOriginalFile_Name + " - failed to be converted.  " + sErrorMessage);
                                sErrorMessage = null;
                            }
                            else
                            {
                                Add_Msg_To_Array(ref aPassed_LogInfo, sOriginalFile_Name + " has been converted to " + outputPath);
                            }
                            outputPath = bkpoutputPath;
                            aNominalThreadDiameter.Clear();
                            aInternalMinorD.Clear();
                            aExternalMinorD.Clear();
                            aSize.Clear();
                            aThreadFamily.Clear();
                            aLengthExternal.Clear();
                            aInsidePipeDiameter.Clear();
                            aLengthInternal.Clear();
                            aThreadHeight.Clear();
                            aThreadTypeExternal.Clear();
                            aThreadTypeInternal.Clear();

                        }
                        else if (sSheet.ToLower() == "begininch")
                        {
                            bStandard = true;
                            sUnit = "inch";
                            aNominalThreadDiameter.Clear();
                            aInternalMinorD.Clear();
                            aExternalMinorD.Clear();
                            aSize.Clear();
                            aThreadFamily.Clear();
                            aLengthExternal.Clear();
                            aInsidePipeDiameter.Clear();
                            aLengthInternal.Clear();
                            aThreadHeight.Clear();
                            aThreadTypeExternal.Clear();
                            aThreadTypeInternal.Clear();

                        }
                        else
                        {
                            if (sSheet.ToLower() == "endinch")
                            {
                                if (aNominalThreadDiameter.Count > 0 && aNominalThreadDiameter.Count == aInternalMinorD.Count && aNominalThreadDiameter.Count == aExternalMinorD.Count && aNominalThreadDiameter.Count == aSize.Count && aNominalThreadDiameter.Count == aThreadFamily.Count)
                                {
                                    nSheet = 3;

                                    aThreadType.Clear();
                                    aSubType.Clear();
                                    for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                    {
                                        aThreadType.Add("1");
                                    }

                                    for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                    {
                                        aSubType.Add("Standard Thread");
                                    }

                                    Write_Excel_XLSX(4, sUnit, aThreadType, aSubType, aThreadFamily, aSize, aNominalThreadDiameter, aInternalMinorD, aExternalMinorD, aEmpty, aLengthExternal, aInsidePipeDiameter, aLengthInternal, aThreadHeight, aThreadTypeExternal, aThreadTypeInternal, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                                    if (sErrorMessage != null)
                                    {
                                        Add_Msg_To_Array(ref aFailed_LogInfo, sOriginalFile_Name + " - failed to be converted.  " + sErrorMessage);
                                        sErrorMessage = null;
                                    }
                                    else
                                    {
                                        Add_Msg_To_Array(ref aPassed_LogInfo, sOriginalFile_Name + " has been converted to " + outputPath);
                                    }
                                    outputPath = bkpoutputPath;
                                }
                                if (bStandard == true)
                                {
                                    bStandard = false;
                                }
                            }
                            if (sSheet.ToLower() == "endmetric")
                            {
                                if (aNominalThreadDiameter.Count > 0 && aNominalThreadDiameter.Count == aInternalMinorD.Count && aNominalThreadDiameter.Count == aExternalMinorD.Count && aNominalThreadDiameter.Count == aSize.Count && aNominalThreadDiameter.Count == aThreadFamily.Count)
                                {
                                    nSheet = 3;
                                }

                                aThreadType.Clear();
                                aSubType.Clear();
                                for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                {
                                    aThreadType.Add("1");
                                }
                                
                                for (i = 0; i <= aThreadFamily.Count - 1; i++)
                                {
                                    aSubType.Add("Standard Thread");
                                }

                                Write_Excel_XLSX(4, sUnit, aThreadType, aSubType, aThreadFamily, aSize, aNominalThreadDiameter, aInternalMinorD, aExternalMinorD, aEmpty, aLengthExternal, aInsidePipeDiameter, aLengthInternal, aThreadHeight, aThreadTypeExternal, aThreadTypeInternal, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                                if (sErrorMessage != null)
                                {
                                    Add_Msg_To_Array(ref aFailed_LogInfo, sOriginalFile_Name + " - failed to be converted.  " + sErrorMessage);
                                    sErrorMessage = null;
                                }
                                else
                                {
                                    Add_Msg_To_Array(ref aPassed_LogInfo, sOriginalFile_Name + " has been converted to " + outputPath);
                                }
                                outputPath = bkpoutputPath;
                                if (bMetric)
                                {
                                    bMetric = false;
                                }
                            }
                            if (sSheet.ToLower() == "beginmetric")
                            {
                                bMetric = true;
                                sUnit = "mm";
                                aNominalThreadDiameter.Clear();
                                aInternalMinorD.Clear();
                                aExternalMinorD.Clear();
                                aSize.Clear();
                                aThreadFamily.Clear();
                                aLengthExternal.Clear();
                                aInsidePipeDiameter.Clear();
                                aLengthInternal.Clear();
                                aThreadHeight.Clear();
                                aThreadTypeExternal.Clear();
                                aThreadTypeInternal.Clear();

                            }
                            else
                            {
                                strSplitLine = sSheet.Split(';');

                                try
                                {
                                    if (bStraight)
                                    {
                                        if (strSplitLine.Length != 5)
                                        {
                                            aHeader.Add(strSplitLine);
                                        }
                                        else
                                        {
                                            aNominalThreadDiameter.Add(strSplitLine[0].Trim());
                                            aInternalMinorD.Add(strSplitLine[1].Trim());
                                            aExternalMinorD.Add(strSplitLine[2].Trim());
                                            aSize.Add(strSplitLine[3].Trim());
                                            aThreadFamily.Add(strSplitLine[4].Trim());
                                        }
                                    }
                                    else if (bTapered)
                                    {
                                        if (strSplitLine.Length != 8)
                                        {
                                            aHeader.Add(strSplitLine);
                                        }
                                        else
                                        {
                                            aNominalThreadDiameter.Add(strSplitLine[0].Trim());
                                            aLengthExternal.Add(strSplitLine[1].Trim());
                                            aInsidePipeDiameter.Add(strSplitLine[2].Trim());
                                            aLengthInternal.Add(strSplitLine[3].Trim());
                                            aThreadHeight.Add(strSplitLine[4].Trim());
                                            aThreadTypeExternal.Add(strSplitLine[5].Trim());
                                            aThreadTypeInternal.Add(strSplitLine[6].Trim());
                                            aThreadFamily.Add(strSplitLine[7].Trim());
                                            aSize.Add(strSplitLine[5].Trim());

                                        }

                                    }
                                }
                                catch (Exception ex)
                                {

                                }
                            }
                        }
                    }
                }
                // Written after all blocks, so each diameter appears once even when several
                // threaded blocks share it.
                if (aMetricSimpleDia.Count > 0)
                {
                    sUnit = "mm";
                    nSheet = 2;
                    outputPath = bkpoutputPath;
                    aSimpleThread_Fit.Clear();
                    aSubType.Clear();
                    for (i = 0; i <= aMetricSimpleDia.Count - 1; i++)
                    {
                        aSubType.Add("Nominal Thread dia.");
                    }
                    for (i = 0; i <= aMetricSimpleDia.Count - 1; i++)
                    {
                        aSimpleThread_Fit.Add("Exact");
                    }

                    Write_Excel_XLSX(3, sUnit, aSubType, aMetricSimpleDia, aSimpleThread_Fit, aMetricSimpleDia, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                }
                if (aStandardSimpleDia.Count > 0)
                {
                    sUnit = "inch";
                    nSheet = 2;

                    outputPath = bkpoutputPath;
                    aSimpleThread_Fit.Clear();
                    aSubType.Clear();
                    for (i = 0; i <= aStandardSimpleDia.Count - 1; i++)
                    {
                        aSubType.Add("Nominal Thread dia.");
                    }
                    for (i = 0; i <= aStandardSimpleDia.Count - 1; i++)
                    {
                        aSimpleThread_Fit.Add("Exact");
                    }

                    Write_Excel_XLSX(3, sUnit, aSubType, aStandardSimpleDia, aSimpleThread_Fit, aStandardSimpleDia, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, aEmpty, ref outputPath, nSheet, ref bInchFile, ref bMetricFile, ref sErrorMessage);
                }
            }
        }
        #endregion
        #region "Add_Msg_To_Array"
        // Adds a message to the array of message, but first checks to see if that message is already in the array.
        public static void Add_Msg_To_Array(ref ArrayList aLogInfo, string sMessage)
        {
            // Appends sMessage unless an identical string is already in the list, found by a
            // linear scan with ordinal comparison. Passed messages name the output path, so
            // several blocks written to the same workbook give one entry. The summary counts are
            // therefore counts of distinct messages, not of blocks.
            bool bMsgFound = false;
            for (int i = 0; i <= aLogInfo.Count - 1; i++)
            {
                string s_Nodes = (string)aLogInfo[i];
                if (sMessage == s_Nodes)
                {
                    bMsgFound = true;
                    break;
                }
            }

            if (!bMsgFound)
            {
                aLogInfo.Add(sMessage);
            }
        }
        #endregion 

        //This check the format of the file and the number of 
        //sheets to see if it look like the template for the database
        private static bool TemplateFile_Format_Correct(string sFilename)
        {
            // Opens the template read-only and rejects it unless its sheet list has exactly six
            // entries, the number CreateFile_From_Scratch builds. Sheet names and order are not
            // checked.
            SpreadsheetDocument spreadSheet = null;
            try
            {
                spreadSheet = SpreadsheetDocument.Open(sFilename, false);

                using (spreadSheet)
                {
                    var workbookpart = spreadSheet.WorkbookPart;
                    var sheets = workbookpart.Workbook.GetFirstChild<Sheets>();

                    if (sheets.Count() != 6)
                    {
                        return false;
                    }

                    spreadSheet.Close();
                }

            }
            catch (Exception ex)
            {

            }

            return true;
        }

        public static void LocationOfExecutable()
        {
            try
            {
                // Points the log and localized template paths at the folder of the running
                // executable and decides bHoleTemplate_Found from customPath, so getCustomPath has
                // to run first. When no usable template is found, a console line says the workbook
                // will be built from scratch in English.
                FileInfo currentPktFile = new FileInfo(Application.ExecutablePath);
                sEXEPath = currentPktFile.DirectoryName;
                sOutputLog = sEXEPath + @"\Output_Log.txt";
                sLocalizedTemplate = sEXEPath + @"\Holes.xlsx";

                if (File.Exists(customPath) == true)
                {
                    if (TemplateFile_Format_Correct(customPath))
                    {
                        bHoleTemplate_Found = true;
                    }
                    else
                    {
                        bHoleTemplate_Found = false;
                    }
                }
                else
                {
                    bHoleTemplate_Found = false;
                }
                if (bHoleTemplate_Found == false)
                {
                    Console.WriteLine("The localized template file: " + customPath + " could not be found or the format isn't correct." + Environment.NewLine + "The utility will create a holes database file using the English language.");

                }

            }
            catch (Exception ex)
            {

            }
        }

        #region "ReadTxtFile_path"
        public static void ConvertHolestxtToXlsxFile(ref string out_file_path, ref string tableName, ref string outDirPath, ref string excelFileName)
        {
            // Runs one conversion: resets the marker state, finds the template, reads
            // out_file_path, checks every line, writes the workbooks if the file passed, and
            // writes the summary log. The first invalid line stops the check and rejects the file;
            // a file whose last marker is neither EndInch nor EndMetric is also rejected. A read
            // failure leaves bFailure set, and after Write_Out_File_Data that is reported as a
            // problem writing out the file.
            ArrayList aData = new ArrayList();
            aFailed_LogInfo = new ArrayList();
            aPassed_LogInfo = new ArrayList();
            bool bFailure = false;
            bool bInvalid = false;
            string sMsg = null;
            bool bValid = true;

            // Stored in a static field because Write_Out_File_Data reads it from there to choose
            // the output suffix.
            standardName = tableName;

            // The marker state must start fresh for each file; otherwise the last marker of an
            // earlier file would decide which first markers are accepted.
            eCurrentHeader = Header.NotDefined;
            // getCustomPath must come before LocationOfExecutable, which tests customPath to set
            // bHoleTemplate_Found.
            getCustomPath();
            LocationOfExecutable();

            ReadInFile(ref out_file_path, ref aData, false, ref bFailure);

            try
            {
                for (int i = 0; i <= aData.Count - 1; i++)
                {
                    // Reset for each line because Check_Line_Format only ever sets it to false;
                    // despite the name, true means the line passed.
                    bInvalid = true;
                    sMsg = null;
                    string sData = (string)aData[i];
                    Check_Line_Format(ref sData, ref bInvalid, ref sMsg);
                    if (bInvalid == false)
                    {
                        Add_Msg_To_Array(ref aFailed_LogInfo, outDirPath + ": File Invalid - " + sMsg);
                        bValid = false;
                        break;
                    }
                }

                // bInvalid is true here only when the loop finished without a failing line. An
                // empty aData leaves it false, so this end check is skipped.
                if (bInvalid && eCurrentHeader != Header.EndInch && eCurrentHeader != Header.EndMetric)
                {
                    Add_Msg_To_Array(ref aFailed_LogInfo, outDirPath + ": File Invalid - It doesn't end with either EndInch or EndMetric.");
                    bValid = false;
                }

                if (bValid)
                {
                    // The per-unit created flags are cleared so the first block of each unit
                    // checks for, and creates, its workbook again.
                    bInchFile = false;
                    bMetricFile = false;
                    Write_Out_File_Data(ref out_file_path, ref aData, ref bFailure, ref outDirPath, ref excelFileName);
                    if (bFailure)
                    {
                        Add_Msg_To_Array(ref aFailed_LogInfo, outDirPath + ": Problem writing out the modified file.");
                        bIsValidFile = bFailure;
                    }
                }
            }
            catch (Exception ex)
            {

            }

            // Counts are taken before the header lines are inserted, so they count log messages.
            // Example with two converted messages and no failures: the passed list gets "Total
            // Files", "Converted Files: 2", "Failed Files: 0", a blank line and "Converted Files:"
            // ahead of the two messages.
            nFailed = aFailed_LogInfo.Count;
            nPassed = aPassed_LogInfo.Count;
            aPassed_LogInfo.Insert(0, "Total Files: " + nTotal_Files_To_Convert.ToString());
            aPassed_LogInfo.Insert(1, "Converted Files: " + nPassed.ToString());
            aPassed_LogInfo.Insert(2, "Failed Files: " + nFailed.ToString());
            if (nPassed > 0)
            {
                aPassed_LogInfo.Insert(3, "");
                aPassed_LogInfo.Insert(4, "Converted Files:");

            }
            // The passed list replaces the contents of Output_Log.txt; the failed list, when not
            // empty, is appended after it under its own heading.
            Write_Out_Array(sOutputLog, aPassed_LogInfo, false);

            if (nFailed > 0)
            {
                aFailed_LogInfo.Insert(0, "");
                aFailed_LogInfo.Insert(1, "Failed Files:");
                Write_Out_Array(sOutputLog, aFailed_LogInfo, true);
            }

            sMsg = "Passed: " + nPassed.ToString() + Environment.NewLine + "Failed: " + nFailed.ToString();

        }
        #endregion
        #region "Write_Out_Array"
        /// <summary>
        /// Writes each list item as one line to sFilename with Encoding.Default, creating the
        /// folder first when it is missing. bAppend false replaces the file and true adds to its
        /// end. Errors in either step are caught and not reported.
        /// </summary>
        public static void Write_Out_Array(string sFilename, ArrayList aOutputArray, bool bAppend)
        {
            int i = 0;
            try
            {
                System.IO.FileInfo aFileUtilities = new System.IO.FileInfo(sFilename);
                if (aFileUtilities.Directory.Exists == false)
                {
                    aFileUtilities.Directory.Create();
                }
            }
            catch (Exception ex)
            {

            }


            try
            {
                StreamWriter sw = new StreamWriter(sFilename, bAppend, Encoding.Default);
                for (i = 0; i <= aOutputArray.Count - 1; i++)
                {
                    sw.WriteLine(aOutputArray[i]);
                }
                // close the stream
                sw.Close();
            }
            catch (Exception ex)
            {
            }
        }
        #endregion
    }
}
