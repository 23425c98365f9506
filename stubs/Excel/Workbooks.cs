// Stand-in for Excel's Workbooks collection and Workbook: a workbook is a list of worksheets, loaded from and
// saved to an .xlsx file with DocumentFormat.OpenXml.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using X = DocumentFormat.OpenXml.Spreadsheet;

namespace Excel
{
    public class Workbooks
    {
        private readonly Application app;
        private readonly List<Workbook> books = new List<Workbook>();
        private int created;

        internal Workbooks(Application app) { this.app = app; }

        public int Count { get { return books.Count; } }

        /// <summary>1-based index, or the workbook's name with or without its extension.</summary>
        public Workbook this[object Index]
        {
            get
            {
                string name = Index as string;
                // A number out of range throws ArgumentOutOfRangeException from the list here,
                // while Excel raises a COMException for a bad index.
                if (name == null) return books[Convert.ToInt32(Index) - 1];
                Workbook wb = books.FirstOrDefault(b => string.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase)
                    || string.Equals(Path.GetFileNameWithoutExtension(b.Name), name, StringComparison.OrdinalIgnoreCase));
                if (wb == null) throw new COMException("Subscript out of range");
                return wb;
            }
        }

        public Workbook Add()
        {
            var wb = new Workbook(app, "Book" + (++created), null);
            // The new workbook always gets one sheet here, while Excel uses the application's
            // SheetsInNewWorkbook setting.
            wb.Sheets.Add();
            return Opened(wb);
        }

        public Workbook Open(string Filename)
        {
            string path = Path.GetFullPath(Filename);
            var wb = new Workbook(app, Path.GetFileName(path), path);
            wb.Load();
            return Opened(wb);
        }

        public void Close() { foreach (Workbook wb in books.ToArray()) wb.Close(); }

        internal void Remove(Workbook wb)
        {
            books.Remove(wb);
            if (app.ActiveWorkbook == wb) app.ActiveWorkbook = books.LastOrDefault();
        }

        private Workbook Opened(Workbook wb)
        {
            books.Add(wb);
            app.ActiveWorkbook = wb;
            return wb;
        }
    }

    public class Workbook
    {
        private readonly Application app;
        private string path;

        internal Workbook(Application app, string name, string path)
        {
            this.app = app;
            Name = name;
            this.path = path;
            Sheets = new Sheets(this);
        }

        internal Application Application { get { return app; } }
        public string Name { get; private set; }
        public string FullName { get { return path ?? Name; } }
        public Sheets Sheets { get; }
        public Sheets Worksheets { get { return Sheets; } }
        public Worksheet ActiveSheet { get; internal set; }

        public void Save() { SaveAs(FullName); }

        /// <summary>Writes .xlsx content whatever the file format asked for.</summary>
        public void SaveAs(string Filename, object FileFormat = null)
        {
            path = Path.GetFullPath(Filename);
            Name = Path.GetFileName(path);
            using (var doc = SpreadsheetDocument.Create(path, SpreadsheetDocumentType.Workbook))
            {
                WorkbookPart wbp = doc.AddWorkbookPart();
                wbp.Workbook = new X.Workbook(new X.Sheets());
                uint id = 1;
                foreach (Worksheet ws in Sheets)
                {
                    WorksheetPart wsp = wbp.AddNewPart<WorksheetPart>();
                    var data = new X.SheetData();
                    // Only cell values are written. Formats and merged ranges are not saved, and
                    // any value that is not a string is stored as a plain number, unlike Excel.
                    foreach (var row in ws.Values.Where(v => v.Value != null).GroupBy(v => v.Key.Row).OrderBy(g => g.Key))
                    {
                        var r = new X.Row { RowIndex = (uint)row.Key };
                        foreach (var v in row.OrderBy(v => v.Key.Col))
                        {
                            var c = new X.Cell { CellReference = Range.CellAddress(v.Key.Row, v.Key.Col) };
                            if (v.Value is string)
                            {
                                c.DataType = X.CellValues.InlineString;
                                c.InlineString = new X.InlineString(new X.Text((string)v.Value) { Space = SpaceProcessingModeValues.Preserve });
                            }
                            else c.CellValue = new X.CellValue(Convert.ToDouble(v.Value).ToString(System.Globalization.CultureInfo.InvariantCulture));
                            r.Append(c);
                        }
                        data.Append(r);
                    }
                    wsp.Worksheet = new X.Worksheet(data);
                    wbp.Workbook.Sheets.Append(new X.Sheet { Id = wbp.GetIdOfPart(wsp), SheetId = id++, Name = ws.Name });
                }
                wbp.Workbook.Save();
            }
        }

        internal void Load()
        {
            using (var doc = SpreadsheetDocument.Open(path, false))
            {
                WorkbookPart wbp = doc.WorkbookPart;
                X.SharedStringTable sst = wbp.SharedStringTablePart?.SharedStringTable;
                foreach (X.Sheet s in wbp.Workbook.Sheets.Elements<X.Sheet>())
                {
                    Worksheet ws = Sheets.Add(null, Sheets.Count > 0 ? Sheets[Sheets.Count] : null);
                    ws.Name = s.Name;
                    foreach (X.Cell c in ((WorksheetPart)wbp.GetPartById(s.Id)).Worksheet.Descendants<X.Cell>())
                    {
                        // Only cached values are read, not formulas or formats. A boolean cell
                        // comes back as its stored text, "1" or "0", and a date as a double, where
                        // Excel gives True/False and a DateTime.
                        object value;
                        if (c.DataType != null && c.DataType.Value == X.CellValues.InlineString) value = c.InlineString.InnerText;
                        else if (c.CellValue == null) continue;
                        else if (c.DataType != null && c.DataType.Value == X.CellValues.SharedString) value = sst.ElementAt(int.Parse(c.CellValue.Text)).InnerText;
                        else if (c.DataType != null && c.DataType.Value != X.CellValues.Number) value = c.CellValue.Text;
                        else value = double.Parse(c.CellValue.Text, System.Globalization.CultureInfo.InvariantCulture);
                        int row, col;
                        Range.ParseAddress(c.CellReference, out row, out col);
                        ws.Values[new CellKey(row, col)] = value;
                    }
                }
                ActiveSheet = Sheets.Count > 0 ? Sheets[1] : null;
            }
        }

        public void Close() { app.Workbooks.Remove(this); }
    }
}
