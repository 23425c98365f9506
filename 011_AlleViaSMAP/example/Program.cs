using System;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.BulkPartAdder;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Utilities;

namespace BulkPartAdderExample
{
    /// <summary>
    /// Starts the Bulk Part Adder wizard as a program of the suite would: the start check with its
    /// licence gate first, then the wizard, which generates parts through the document's own generation; the
    /// files it wrote are listed at the end.
    /// Usage: BulkPartAdderExample.exe
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static int Main()
        {
            Application.EnableVisualStyles();
            LocalLRS.CommonInit();
            LicenseClient lic = new LicenseClient(true);
            if (!AppStarter.StartCheck(lic, true, true, "Bulk Part Adder example"))
                return 1;
            try
            {
                var app = new BulkPartApp(Generate);
                if (app.AddParts() != BulkPartApp.BulkAddResult.Finish)
                    return 2;
                foreach (string file in app.FilesToAdd)
                    Console.WriteLine(file);
                return 0;
            }
            finally
            {
                lic.ReleaseLicense();
            }
        }

        /// <summary>Generates the parts; true when each of them has its file.</summary>
        private static bool Generate(MultiDocArray docs)
        {
            var parts = docs.DocbyID.Values.Cast<StdDocument>().ToList();
            foreach (StdDocument doc in parts)
                doc.Generate(new LogMan());
            return parts.All(d => d.StatusID == STATUS.Updated);
        }
    }
}
