/*
 * Rebases stored folder paths after an installation root moves from one path to another.
 * SacPathChange loads the settings, sets the main folder to the new root, moves the database name
 * and the working, standard and HTML folders onto the new root through ReplaceString, and then
 * saves. DBPathChange loads the settings and then has Administrative rewrite the paths held in the
 * database. Each entry point loads the settings on its own and throws if loading fails.
 */
using System;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Base.DB;

namespace AlleVia.SMAP.Utilities
{
    public class ConfigPathChange
    {
        public struct PathChangeParams
        {
            public string pathOld;
            public string pathNew;
        };
        public static void SacPathChange(PathChangeParams par) 
        {
            Settings.LOAD_SETTINGS_RESULT enmSettingsLoaded = Settings.LoadSettings(new LicenseClient(false), false, 0);
            // NO_DB is accepted here because this method only rewrites settings; DBPathChange
            // writes to the database and so requires OK.
            if (enmSettingsLoaded == Settings.LOAD_SETTINGS_RESULT.OK || enmSettingsLoaded == Settings.LOAD_SETTINGS_RESULT.NO_DB)
            {
                Settings.SMAPFolder = par.pathNew;
                Settings.DBName = ReplaceString(Settings.DBName, par.pathOld, par.pathNew);
                Settings.WorkingFolder = ReplaceString(Settings.WorkingFolder, par.pathOld, par.pathNew);
                Settings.StandardFolder = ReplaceString(Settings.StandardFolder, par.pathOld, par.pathNew);
                Settings.HTMLFolder = ReplaceString(Settings.HTMLFolder, par.pathOld, par.pathNew);

                if (!Settings.SaveSettings())
                    throw new Exception("Settings save failed");
            }
            else
                throw new Exception("Loading license error: " + enmSettingsLoaded.ToString());
        }

        public static void DBPathChange(PathChangeParams par) 
        {
            Settings.LOAD_SETTINGS_RESULT enmSettingsLoaded = Settings.LoadSettings(new LicenseClient(false), false, 0);
            if (enmSettingsLoaded != Settings.LOAD_SETTINGS_RESULT.OK)
                throw new Exception("Loading license error: " + enmSettingsLoaded.ToString());

            Administrative.UpdateDocumentPaths(par.pathOld, par.pathNew);
            Administrative.admin_updatePath(par.pathOld, par.pathNew);
        }

        static string ReplaceString(string sourceString, string oldString, string newString) 
        {
            // Matches the prefix ignoring case and trims trailing backslashes from both roots, so
            // the separator comes from the remainder: "C:\Old\Data\db.mdb" with old "C:\Old\" and
            // new "D:\New" keeps "\Data\db.mdb" and gives "D:\New\Data\db.mdb". Paths outside the
            // old root come back unchanged.
            if (sourceString.StartsWith(oldString, StringComparison.CurrentCultureIgnoreCase))
            {
                int dbNameTrimLength = oldString.TrimEnd(new char[] { '\\' }).Length;
                string dbNameTrimmed = sourceString.Substring(dbNameTrimLength);
                return newString.TrimEnd(new char[] { '\\' }) + dbNameTrimmed;
            }
            else
                return sourceString;
        }
    }
}
