// Stand-in for the Excel application object (ProgId "Excel.Application"): its workbooks, the active workbook
// and the selection, with the members 004's ExcelMan calls late-bound.
using System.Runtime.InteropServices;

namespace Excel
{
    [ProgId("Excel.Application")]
    public class Application
    {
        public Application() { Workbooks = new Workbooks(this); }

        public bool Visible { get; set; }
        public bool DisplayAlerts { get; set; } = true;
        public int WindowState { get; set; }
        public Workbooks Workbooks { get; }
        public Workbook ActiveWorkbook { get; set; }
        public Range Selection { get; internal set; }
        internal Range Clipboard { get; set; }

        public void Quit() { Workbooks.Close(); }
    }
}
