/*
 * Finds file locations under folders supplied by FileServer and Settings, and throws a
 * TransformException with a localized message when an expected folder is missing.
 */
using AlleVia.SMAP.Base;
using System.IO;

namespace AlleVia.StdParts.QuickDBLoader
{
    static class SettingsUtils
    {
        internal static void GetGlobalLogFullName(string logName, out string globalLogFolderFullName)
        {
            globalLogFolderFullName = string.Empty;

            string globalLogFolder = FileServer.GetTempDirectory();
            // Only existence is checked; nothing here creates the folder.
            if (!Directory.Exists(globalLogFolder))
            {
                throw new TransformException(LocalLRS.GetStr("dblCannotCreateLogFoler", "#Creation of logging folder failed."));
            }
            globalLogFolderFullName = FileServer.BuildPath(globalLogFolder, logName);
        }

        internal static string GetInstallDbFullName()
        {
            // Gives the folder name 3D-Standard_Parts_V19.00 under the standard folder; the .mdf
            // is then expected in its Parent_Parts subfolder.
            string installDbFolder = string.Format("{0}_V{1}", "3D-Standard_Parts", "19.00");
            string installDbParentFolder = FileServer.BuildPath(FileServer.BuildPath(Settings.StandardFolder, installDbFolder), "Parent_Parts");
            /// 0. Check if the Quick DB parent parts folder exists. If not, there is nothing we can do.
            if (!Directory.Exists(installDbParentFolder))
            {
                throw new TransformException(LocalLRS.GetStr("dblCannotFindQuickDBFolder", "#QuickDB parent parts folder does not exist."));
            }

            // Only the folder is checked, not the .mdf file, so the returned path may point to a
            // file that doesn't exist yet.
            return Path.Combine(installDbParentFolder, "QuickDB_V19_00.mdf");
        }
    }
}
