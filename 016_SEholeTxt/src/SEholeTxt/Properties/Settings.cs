/*
 * Keeps per-user settings through ApplicationSettingsBase: two path strings that start empty and a
 * first-run flag that starts true. All are reached through the single synchronized Default
 * instance, and changes last beyond the run only after Save is called on it.
 */
using System.Configuration;

namespace SEholeTxt.Properties
{
    /// <summary>The user's settings: the two paths of the last run, and whether a run has been saved yet.</summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [UserScopedSetting]
        [DefaultSettingValue("")]
        public string HOLE_DB_SE_PATH
        {
            get { return (string)this["HOLE_DB_SE_PATH"]; }
            set { this["HOLE_DB_SE_PATH"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("")]
        public string HOLE_DB_SWX_PATH
        {
            get { return (string)this["HOLE_DB_SWX_PATH"]; }
            set { this["HOLE_DB_SWX_PATH"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("True")]
        public bool IsFirstRun
        {
            // When no user value has been stored, the default text "True" is converted to the bool
            // true.
            get { return (bool)this["IsFirstRun"]; }
            set { this["IsFirstRun"] = value; }
        }
    }
}
