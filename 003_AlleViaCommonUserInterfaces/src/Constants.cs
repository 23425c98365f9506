/*
 * Holds namespace strings used by the localization code; Utilities passes LRS_NAMESPACE as the
 * first key of its localized string lookups.
 */
namespace AlleVia.Common.UserInterfaces
{
    using AlleVia.Common.LangResImpl;
    using AlleVia.Common.UserInterfaces.DotNetBar;
    using DevComponents.DotNetBar;
    using System.Runtime.CompilerServices;

    public class Constants
    {
        public Constants()
        {
        }
        /// <summary>
        /// Both values are built from the type's namespace when the class loads, so moving
        /// Constants to another namespace changes these keys.
        /// </summary>
        public static readonly string LRS_ENUM_NAMESPACE = (typeof(Constants).Namespace + ".Enums");
        public static readonly string LRS_NAMESPACE = typeof(Constants).Namespace;
    }
}
