/*
 * Each property looks its text up in the SEholeTxt.Resource1 resources on every read, through one
 * shared ResourceManager. The result follows the thread's current UI culture at that moment and
 * falls back to the neutral resources when no culture-specific text exists.
 */
using System.Resources;

namespace SEholeTxt
{
    /// <summary>The program's texts (Resource1.resx), in the current UI culture.</summary>
    internal static class Resource1
    {
        /// <summary>
        /// The base name must match the manifest name of the embedded resource. If no such resource
        /// is embedded, the first GetString throws MissingManifestResourceException.
        /// </summary>
        internal static readonly ResourceManager ResourceManager = new ResourceManager("SEholeTxt.Resource1", typeof(Resource1).Assembly);
        /// <summary>
        /// GetString returns null, not an empty string, for a key that has no entry in any
        /// culture's resources.
        /// </summary>
        internal static string HelpString => ResourceManager.GetString("HelpString");
        internal static string strDocumentError => ResourceManager.GetString("strDocumentError");
        internal static string strExtension_SLDEDB => ResourceManager.GetString("strExtension_SLDEDB");
        internal static string strFillMigratedPath => ResourceManager.GetString("strFillMigratedPath");
        internal static string strFillSldedbPath => ResourceManager.GetString("strFillSldedbPath");
        internal static string strHoleMappingTitle => ResourceManager.GetString("strHoleMappingTitle");
        internal static string strINIReadOnly => ResourceManager.GetString("strINIReadOnly");
        internal static string strImproperDoc => ResourceManager.GetString("strImproperDoc");
        internal static string strIniFile => ResourceManager.GetString("strIniFile");
        internal static string strInvalidSWXHoleDatabaseFile => ResourceManager.GetString("strInvalidSWXHoleDatabaseFile");
        internal static string strMessage => ResourceManager.GetString("strMessage");
        internal static string strMessageTitle => ResourceManager.GetString("strMessageTitle");
        internal static string strMigFailed => ResourceManager.GetString("strMigFailed");
        internal static string strMigFileComp => ResourceManager.GetString("strMigFileComp");
        internal static string strMsg_SolidEdgeNotStarted => ResourceManager.GetString("strMsg_SolidEdgeNotStarted");
        internal static string strMsg_SolidWorksNotStarted => ResourceManager.GetString("strMsg_SolidWorksNotStarted");
        internal static string strOpenDBFailed => ResourceManager.GetString("strOpenDBFailed");
        internal static string strOpenFile => ResourceManager.GetString("strOpenFile");
        internal static string strReadOnly => ResourceManager.GetString("strReadOnly");
        internal static string strSWXInvalidFile => ResourceManager.GetString("strSWXInvalidFile");
        internal static string strSelFolder => ResourceManager.GetString("strSelFolder");
        internal static string strUnableOpenProperty => ResourceManager.GetString("strUnableOpenProperty");
        internal static string strsldedbFileInfo => ResourceManager.GetString("strsldedbFileInfo");
        internal static string strsldedbpath => ResourceManager.GetString("strsldedbpath");
    }
}
