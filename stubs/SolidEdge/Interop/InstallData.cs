// Stand-in for Solid Edge's install-data object (ProgId "SolidEdge.InstallData", type library
// SolidEdge.InstallData.Interop): version, language and program folder of the stand-in.
using System.Globalization;
using System.Runtime.InteropServices;

namespace SolidEdge.InstallData.Interop
{
    public interface ISEInstallData
    {
        string GetVersion();
        int GetLanguageID();
        string GetInstalledPath();
    }

    [ProgId("SolidEdge.InstallData")]
    public class SEInstallDataClass : ISEInstallData
    {
        public string GetVersion() { return SolidEdge.StandIn.Install.Version; }
        public int GetLanguageID() { return CultureInfo.CurrentUICulture.LCID; }
        public string GetInstalledPath() { return SolidEdge.StandIn.Install.Folder("Program"); }
    }
}
