// Stand-in for the SolidWorks application (ProgId "SldWorks.Application") and its interface interop.sldWorks.SldWorks.
// Its program folder is SolidWorks under the user's local application data.
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace interop.sldWorks
{
    public interface SldWorks
    {
        bool Visible { get; set; }
        string GetExecutablePath();
        void ExitApp();
    }

    [ProgId("SldWorks.Application")]
    public class SldWorksClass : SldWorks
    {
        public bool Visible { get; set; }
        public string GetExecutablePath() { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SolidWorks"); }
        public void ExitApp() { }
    }
}
