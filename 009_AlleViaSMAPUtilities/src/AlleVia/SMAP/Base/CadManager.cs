using System.Reflection;
using System.Runtime.InteropServices;

namespace AlleVia.SMAP.Base
{
    /// <summary>
    /// Registers the CAD add-in assemblies for COM, as RegAsm /codebase does; each add-in's own
    /// registration function then enters it in its CAD system. Works on Windows only.
    /// </summary>
    public class CadManager
    {
        public void RegisterSolidEdgeAddIn(string path) => Register(path, true);

        public void UnregisterSolidEdgeAddIn(string path) => Register(path, false);

        public void RegisterSolidWorksAddIn(string path) => Register(path, true);

        public void UnregisterSolidWorksAddIn(string path) => Register(path, false);

        private static void Register(string path, bool register)
        {
            Assembly addin = Assembly.LoadFrom(path);
            RegistrationServices rs = new RegistrationServices();
            if (register)
                rs.RegisterAssembly(addin, AssemblyRegistrationFlags.SetCodeBase);
            else
                rs.UnregisterAssembly(addin);
        }
    }
}
