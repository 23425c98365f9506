/*
 * Tests build a small SQLite hole database, run SEholeTxt on it and read the generated xlsx
 * workbooks back with the Open XML SDK. The console tests start the executable under mono, with
 * MONO_IOMAP=all, a chosen LANG and a Windows-style output path, and answer its closing key press
 * through standard input. Rows turns each sheet row into a "column:value" string, so whole rows
 * are compared at once. The text converter is called by reflection, and the two Windows Forms
 * windows run in-process, with XDG_DATA_HOME pointed at a fresh folder so their settings files
 * stay separate.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using Mono.Data.Sqlite;
using SEholeTxt;
using Xunit;

// SEholeTxt as its users start it: the console conversion runs the program (under MONO_IOMAP=all, as the
// README says), the mapping dialog runs in this process (under Xvfb).
public class SEholeTxtTests
{
    /// <summary>
    /// The program under test is expected beside the test assembly.
    /// </summary>
    static readonly string Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SEholeTxt.exe");

    /// <summary>
    /// The empty "out" subfolder is the conversion target; the refusal tests check that it stays
    /// empty.
    /// </summary>
    static string NewDir()
    {
        string dir = Path.Combine(Path.GetTempPath(), "seholetxt-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(dir, "out"));
        return dir;
    }

    /// <summary>A hole database: ANSI inch (AI), ANSI metric (AM) and DIN threads, AI and DIN pipe tap drills.
    /// Measures are texts with '.', as the loader parses them.</summary>
    static string MakeDb(string dir)
    {
        // The file name and extension are what the converter is given; the tables are created here
        // from scratch.
        string db = Path.Combine(dir, "holes.sldedb");
        using (var c = new SqliteConnection("Data Source=" + db))
        {
            c.Open();
            // Apart from KEY and ENABLED, the columns have no declared type, so SQLite stores the
            // quoted measures as text. The REAL test below relies on this and converts them to
            // numbers.
            string thrd = "(SIZE, THD_DIA, ADVANCE, THD_MINORI, THD_MINOR, TAP_DRILL, TPU, KEY INTEGER, THD_DESC, FULL_SIZE, SERIES, ENABLED INTEGER)";
            string pipe = "(SIZE, SERIES, THD_DESC, DIAMETER, PITCH_DIA, THD_LENGTH, TAP_DRILL, THD_DEPTH)";
            // The #10 and M10 rows are each inserted twice with different keys to check that
            // repeated rows are written once. M12 has an empty SERIES, and the '1/8' NPSM row sits
            // in the thread table.
            string sql = "CREATE TABLE AI_DATA_THRD " + thrd + "; CREATE TABLE AM_DATA_THRD " + thrd + "; CREATE TABLE DIN_DATA_THRD " + thrd + ";" +
                "CREATE TABLE AI_DATA_HW_PIPETAPDRILLS " + pipe + "; CREATE TABLE DIN_DATA_HW_PIPETAPDRILLS " + pipe + ";" +
                "INSERT INTO AI_DATA_THRD VALUES ('#10','0.19','0.03','0.1507','0.1389','0.159','24',1,'','#10-24 UNC','UNC',1)," +
                "('#10','0.19','0.03','0.1507','0.1389','0.159','24',2,'','#10-24 UNC','UNC',1)," +
                "('1/4','0.25','0.04','0.2013','0.1887','0.201','28',3,'','1/4-28 UNF','UNF',1)," +
                "('1/8','0.3954','0','0.3479','0.3479','0.3479','28',4,'1/8 NPSM','1/8 NPSM','NPSM',1);" +
                "INSERT INTO AM_DATA_THRD VALUES ('M6','6','1','4.917','4.773','5','1',1,'','M6x1.0','M',1);" +
                "INSERT INTO DIN_DATA_THRD VALUES ('M10','10','1.5','8.376','8.16','8.5','0.66',1,'','M10x1.5','M',1)," +
                "('M10','10','1.5','8.376','8.16','8.5','0.66',2,'','M10x1.5','M',1)," +
                "('M12','12','1.75','10.106','9.853','10.2','0.57',3,'','M12x1.75','',1);" +
                "INSERT INTO AI_DATA_HW_PIPETAPDRILLS VALUES ('1/8','NPT','1/8 NPT','0.405','0.3736','0.2639','0.339','0.3896');" +
                "INSERT INTO DIN_DATA_HW_PIPETAPDRILLS VALUES ('R1/8','Rc','Rc1/8','9.728','9.147','6.5','8.4','6.5');";
            using (var cmd = new SqliteCommand(sql, c))
                cmd.ExecuteNonQuery();
        }
        return db;
    }

    /// <summary>Runs the program with the arguments (single-quoted for Mono) and answers its closing key press.</summary>
    static string Run(string lang, params string[] args)
    {
        // Each argument is wrapped in single quotes, so the backslashes of a Windows-style path
        // reach the program as typed.
        var psi = new ProcessStartInfo("mono", "'" + Exe + "' " + string.Join(" ", args.Select(a => "'" + a + "'")))
        { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
        // MONO_IOMAP=all makes Mono map backslash separators and case differences onto the Unix
        // file system, so the Windows-style output folder resolves.
        psi.EnvironmentVariables["MONO_IOMAP"] = "all";
        // LANG picks the culture of the run, which lets a test convert under de_DE, where ',' is
        // the decimal separator.
        psi.EnvironmentVariables["LANG"] = lang;
        using (Process p = Process.Start(psi))
        {
            // The newline is written before reading, so the program's final wait for a key press
            // returns and its output ends.
            p.StandardInput.WriteLine();
            string output = p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            return output;
        }
    }

    /// <summary>The sheet's rows below the header, each as "A:value B:value ..." over its filled cells.</summary>
    static List<string> Rows(string xlsx, string sheetName)
    {
        using (SpreadsheetDocument doc = SpreadsheetDocument.Open(xlsx, false))
        {
            WorkbookPart wb = doc.WorkbookPart;
            // Single throws unless exactly one sheet has this name, so a missing or duplicated
            // sheet fails the test here.
            Sheet sheet = wb.Workbook.Descendants<Sheet>().Single(s => s.Name == sheetName);
            // Shared-string cells store an index into this list, so cell value "3" means the
            // fourth string.
            var strings = wb.SharedStringTablePart.SharedStringTable.Elements<SharedStringItem>().Select(i => i.InnerText).ToList();
            // The Units sheet has no header row, so nothing is skipped there. The column letter is
            // the reference up to its first digit, so "D2" gives "D". Absent cells are left out,
            // which is why F is missing from the expected rows.
            return ((WorksheetPart)wb.GetPartById(sheet.Id)).Worksheet.Descendants<Row>().Skip(sheetName == "Units" ? 0 : 1)
                .Select(r => string.Join(" ", r.Elements<Cell>().Select(c => new string(c.CellReference.Value.TakeWhile(char.IsLetter).ToArray()) + ":" +
                    (c.DataType != null && c.DataType.Value == CellValues.SharedString ? strings[int.Parse(c.CellValue.Text)] : c.CellValue.Text)))).ToList();
        }
    }

    [Fact]
    public void ConsoleConvertsTwoStandardsIntoHoleSpreadsheets()
    {
        // The output path is handed over in Windows form with a trailing backslash, e.g.
        // "\tmp\seholetxt-…\out\", and MONO_IOMAP turns it back into the Unix folder.
        string dir = NewDir(), db = MakeDb(dir), outDir = dir.Replace('/', '\\') + "\\out\\";
        Assert.Contains("successfully created", Run("en_US.UTF-8", db, outDir, "DIN"));
        // A comma-decimal culture: the numbers still come out right.
        Assert.Contains("successfully created", Run("de_DE.UTF-8", db, outDir, "AI"));
        // A second run into the same folder leaves the spreadsheet as it is.
        Assert.Contains("holes_DIN.xlsx: File already exists.", Run("en_US.UTF-8", db, outDir, "DIN"));

        // The assertion pins both the names and the order of the six sheets.
        string din = Path.Combine(dir, "out", "holes_DIN.xlsx");
        using (SpreadsheetDocument doc = SpreadsheetDocument.Open(din, false))
            Assert.Equal(new[] { "Instruction", "Units", "Simple", "Threaded", "Counterbore", "Countersink" },
                doc.WorkbookPart.Workbook.Descendants<Sheet>().Select(s => s.Name.Value));
        Assert.Equal(new[] { "A:mm" }, Rows(din, "Units"));
        // Repeated rows are written once; an empty SERIES takes its family from the full size.
        Assert.Equal(new[] {
            "A:1 B:Standard Thread C:M D:M10x1.5 E:10 G:8.376 H:8.16",
            "A:1 B:Standard Thread C:Mx1.75 D:M12x1.75 E:12 G:10.106 H:9.853",
            "A:3 B:Tapered Pipe Thread C:Rc I:9.728 J:6.5 K:8.4 L:6.5 M:0.581 N:R1/8 Rc O:R1/8 Rc" }, Rows(din, "Threaded"));

        // The AI tables are written to holes_ANSI_Inch.xlsx and the AM tables to
        // holes_ANSI_Metric.xlsx.
        string inch = Path.Combine(dir, "out", "holes_ANSI_Inch.xlsx");
        Assert.Equal(new[] { "A:inch" }, Rows(inch, "Units"));
        Assert.Equal(new[] {
            "A:1 B:Standard Thread C:UNC D:#10-24 UNC E:0.19 G:0.151 H:0.139",
            "A:1 B:Standard Thread C:UNF D:1/4-28 UNF E:0.25 G:0.201 H:0.189",
            "A:2 B:Straight Pipe Thread C:NPSM D:1/8 NPSM E:0.3954 G:0.3479 H:0.3479",
            "A:3 B:Tapered Pipe Thread C:NPT I:0.405 J:0.2639 K:0.339 L:0.3896 M:0.0314 N:1/8 NPT O:1/8 NPT" }, Rows(inch, "Threaded"));
        // AM has no pipe table in this database, yet the ANSI metric sheet is expected to carry
        // the DIN taper pipe row.
        Assert.Equal(new[] { "A:1 B:Standard Thread C:M D:M6x1.0 E:6 G:4.917 H:4.773",
            "A:3 B:Tapered Pipe Thread C:Rc I:9.728 J:6.5 K:8.4 L:6.5 M:0.581 N:R1/8 Rc O:R1/8 Rc" },
            Rows(Path.Combine(dir, "out", "holes_ANSI_Metric.xlsx"), "Threaded"));
    }

    [Fact]
    public void MeasuresStoredAsNumbersComeOutRightUnderACommaCulture()
    {
        string dir = NewDir(), db = MakeDb(dir), outDir = dir.Replace('/', '\\') + "\\out\\";
        // The same DIN measures stored as numbers instead of texts.
        using (var c = new SqliteConnection("Data Source=" + db))
        {
            c.Open();
            // After the casts the values are stored as REAL, so the loader reads numbers rather
            // than texts, and under de_DE they must still come out with '.', e.g. 8.376.
            string sql = "UPDATE DIN_DATA_THRD SET THD_DIA = CAST(THD_DIA AS REAL), ADVANCE = CAST(ADVANCE AS REAL), THD_MINORI = CAST(THD_MINORI AS REAL)," +
                " THD_MINOR = CAST(THD_MINOR AS REAL), TAP_DRILL = CAST(TAP_DRILL AS REAL), TPU = CAST(TPU AS REAL);" +
                "UPDATE DIN_DATA_HW_PIPETAPDRILLS SET DIAMETER = CAST(DIAMETER AS REAL), PITCH_DIA = CAST(PITCH_DIA AS REAL)," +
                " THD_LENGTH = CAST(THD_LENGTH AS REAL), TAP_DRILL = CAST(TAP_DRILL AS REAL), THD_DEPTH = CAST(THD_DEPTH AS REAL);";
            using (var cmd = new SqliteCommand(sql, c))
                cmd.ExecuteNonQuery();
        }
        Assert.Contains("successfully created", Run("de_DE.UTF-8", db, outDir, "DIN"));
        Assert.Equal(new[] {
            "A:1 B:Standard Thread C:M D:M10x1.5 E:10 G:8.376 H:8.16",
            "A:1 B:Standard Thread C:Mx1.75 D:M12x1.75 E:12 G:10.106 H:9.853",
            "A:3 B:Tapered Pipe Thread C:Rc I:9.728 J:6.5 K:8.4 L:6.5 M:0.581 N:R1/8 Rc O:R1/8 Rc" }, Rows(Path.Combine(dir, "out", "holes_DIN.xlsx"), "Threaded"));
    }

    [Fact]
    public void HoleTextWithABlankLineBetweenSectionsIsConvertedWhole()
    {
        string dir = NewDir(), txt = Path.Combine(dir, "holes.txt");
        // Fields are separated by ";" and tabs, and an empty line separates the first metric
        // section from the second. Both sections must reach the sheet.
        File.WriteAllLines(txt, new[] { "BeginMetric", "10.000;\t\t8.376;\t\t8.160;\t\tM10x1.5;\t\tM", "EndMetric", "",
            "BeginMetric", "BeginStraightPipe", "EndStraightPipe", "BeginTaperPipe",
            "9.728;\t\t6.5;\t\t8.4;\t\t6.5;\t\t0.581;\t\tR1/8 Rc;\t\tR1/8 Rc;\t\tRc", "EndTaperPipe", "EndMetric" });
        // The arguments are the text file, the standard, the output folder and the base name, and
        // give holes_DIN.xlsx in "out".
        var args = new object[] { txt, "DIN", Path.Combine(dir, "out"), "holes" };
        // The converter type is looked up by name in the program's assembly, and the method is
        // called static (null target).
        typeof(HoleMappingUI).Assembly.GetType("SEholeTxt.TxtToXlsxConv").GetMethod("ConvertHolestxtToXlsxFile").Invoke(null, args);
        Assert.Equal(new[] {
            "A:1 B:Standard Thread C:M D:M10x1.5 E:10 G:8.376 H:8.16",
            "A:3 B:Tapered Pipe Thread C:Rc I:9.728 J:6.5 K:8.4 L:6.5 M:0.581 N:R1/8 Rc O:R1/8 Rc" }, Rows(Path.Combine(dir, "out", "holes_DIN.xlsx"), "Threaded"));
    }

    [Theory]
    [InlineData("/?", "out", "Usage: SEholeTxt")]
    [InlineData("GB", "out", "GB standard is not supported")]
    [InlineData("DIN", "missing", "Usage: SEholeTxt")]
    public void HelpAndRefusalsConvertNothing(string standard, string folder, string expected)
    {
        string dir = NewDir();
        // Each case fails a different check: "/?" asks for help, GB is refused, and "missing"
        // names an output folder that does not exist.
        string output = Run("en_US.UTF-8", MakeDb(dir), dir.Replace('/', '\\') + "\\" + folder + "\\", standard);
        Assert.Contains(expected, output);
        Assert.Empty(Directory.GetFiles(Path.Combine(dir, "out")));
    }

    [Fact]
    public void MappingDialogWritesTheIniAndReadsItBack()
    {
        // The Solid Edge stand-in's install, with its translator settings, in a folder of its own.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", NewDir());
        // getIniPathExist fills the path through the ref argument, under the XDG_DATA_HOME folder
        // set above; the test creates its directory.
        string ini = "";
        new HoleMappingUI().getIniPathExist(ref ini);
        Directory.CreateDirectory(Path.GetDirectoryName(ini));
        File.WriteAllText(ini, "[General]\nVersion=1\n\n[Hole Table mapping]\nswStandardDIN=Old DIN\nswStandardGB=GB holes\n");
        // The name map is a static field, so it outlives each dialog and is cleared before each
        // part.
        var map = (IDictionary<string, string>)typeof(HoleMappingUI).Assembly.GetType("SEholeTxt.DBUtils").GetField("mapDataBaseNames").GetValue(null);

        // Opening the dialog after a run writes the new spreadsheet names; the other values stay.
        map.Clear();
        // The dialog is expected to write the name without its ".xlsx", as
        // "swStandardDIN=holes_DIN".
        map["DIN"] = "holes_DIN.xlsx";
        using (var dialog = new HoleMappingUI())
            dialog.Show();
        string[] lines = File.ReadAllLines(ini);
        Assert.Equal(new[] { "[General]", "Version=1", "", "[Hole Table mapping]", "swStandardDIN=holes_DIN", "swStandardGB=GB holes" }, lines.Take(6));
        // The dialog writes 17 swStandard keys in all, the two seeded ones among them.
        Assert.Equal(17, lines.Count(l => l.StartsWith("swStandard")));

        // Without a run the dialog shows the file's values, and OK saves what the user typed.
        map.Clear();
        using (var dialog = new HoleMappingUI())
        {
            dialog.Show();
            Assert.Equal("holes_DIN", dialog.Controls.Find("txt_DIN", true)[0].Text);
            Assert.Equal("GB holes", dialog.Controls.Find("txt_GB", true)[0].Text);
            // JIS is changed before OK, so the save is checked on a value the file did not hold.
            dialog.Controls.Find("txt_JIS", true)[0].Text = "JIS holes";
            ((Button)dialog.Controls.Find("btn_OKINI", true)[0]).PerformClick();
        }
        Assert.Contains("swStandardJIS=JIS holes", File.ReadAllLines(ini));
    }

    [Fact]
    public void WindowReportsEachRunOnItsOwn()
    {
        // The window's settings and the Solid Edge stand-in's install in a folder of their own.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", NewDir());
        string dir = NewDir(), db = MakeDb(dir);
        // Collects the text of each modal box in the order the run shows them.
        var said = new List<string>();
        // A Windows Forms timer ticks on the UI thread, and a modal box runs its own message loop,
        // so this handler still runs while PerformClick waits for the box.
        using (var timer = new Timer { Interval = 50 })
        using (var form = new HoleDBUI_Form())
        {
            // Each box a run shows is read and answered with OK.
            timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                {
                    // A box with a private msgbox_text field reports that text; any other modal
                    // form reports its title.
                    said.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic)?.GetValue(f) ?? f.Text);
                    // Setting DialogResult on a modal form closes it, which lets the run continue.
                    f.DialogResult = DialogResult.OK;
                }
            };
            timer.Start();
            form.Show();
            form.Controls.Find("textBox_SWXHoledatabaseFile", true)[0].Text = db;
            form.Controls.Find("textBox_MigratedSWXDatabaseFile", true)[0].Text = Path.Combine(dir, "out");
            var run = (Button)form.Controls.Find("btn_Run", true)[0];
            // The button is enabled directly, since the paths are set in code rather than chosen
            // through the window.
            run.Enabled = true;

            // All standards, as the window ticks them, where the database lacks some; then only DIN.
            run.PerformClick();
            // With every standard ticked, the run stops at the first standard the database lacks
            // and shows only this one box.
            Assert.Equal(new[] { "The hole database file is invalid." }, said);
            // Only the DIN box stays ticked, and the database has every DIN table.
            foreach (CheckBox c in form.Controls.Find("ChkBoxStd_Panel", true)[0].Controls.OfType<CheckBox>())
                c.Checked = c.Text == "DIN";
            said.Clear();
            run.PerformClick();
            // Only the first box is checked, so any later boxes do not affect the result.
            Assert.Equal("The hole database migration is complete. Standards converted: 1", said.First());
        }
    }
}
