using System;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Utilities;
using AlleVia.SMAP.Utilities.Importing;

namespace ImportExample
{
    /// <summary>
    /// Registers the standard parts of a folder (and its subfolders) in the catalogue database, as
    /// a program of the suite does: the start check with its licence gate first, then the import.
    /// Usage: ImportExample.exe folder
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            LocalLRS.CommonInit();
            LicenseClient lic = new LicenseClient(true);
            if (!AppStarter.StartCheck(lic, true, true, "Import example"))
                return 1;
            try
            {
                Import import = new Import(false);
                import.ErrorOccurred += (file, message) => Console.WriteLine(file + ": " + message);
                import.MainItemChange += (item, index) => Console.WriteLine(index + " " + item);
                var files = import.LoadFiles(args[0], true, "PAR ASM PSM", ImportMode.STD);
                import.Import_STD(new CountableWrapStringDict(files), true, false, "Import example", false);
                return 0;
            }
            finally
            {
                lic.ReleaseLicense();
            }
        }
    }
}
