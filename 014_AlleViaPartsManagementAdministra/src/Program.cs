namespace AlleVia.PartsManagement.Administrator
{
    using System;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Windows.Forms;
    using AlleVia.Common.UserInterfaces.Administrator;
    using AlleVia.StdParts.Settings;

    /// <summary>
    /// The Administrator's start: the main window with the plug-ins found in the assemblies beside
    /// the program, or with arguments (/s /spf &lt;configFolder&gt; [/ver &lt;ver&gt;]) the plug-ins'
    /// silent mode.
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            string folder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            IPluginResolver resolver = PluginResolver.ResolveAdministratorPlugins(manager =>
            {
                foreach (string dll in Directory.GetFiles(folder, "AlleVia.*.dll"))
                    manager.AddCompositionSource(Assembly.LoadFrom(dll));
            });
            if (args.Length > 0)
            {
                foreach (ISilentMode plugin in resolver.GetResolvedPlugins().Select(p => p.Value).OfType<ISilentMode>())
                    plugin.Run(args.ToList());
                return;
            }
            Application.EnableVisualStyles();
            Application.Run(new MainForm(resolver));
        }
    }
}
