using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.CodeDom.Compiler;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.PartFinderLib.Properties
{
    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), DebuggerNonUserCode]
    internal class Resources
    {
        private static ResourceManager resourceMan;

        private static CultureInfo resourceCulture;

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    ResourceManager resourceManager = new ResourceManager("AlleVia.SMAP.PartFinderLib.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = resourceManager;
                }
                return resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static Icon _16_AssemblyFolder
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_AssemblyFolder", resourceCulture);
            }
        }

        internal static Icon _16_BookmarksCategory
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_BookmarksCategory", resourceCulture);
            }
        }

        internal static Icon _16_BookmarksPart
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_BookmarksPart", resourceCulture);
            }
        }

        internal static Icon _16_CopyToWorkingFolder
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_CopyToWorkingFolder", resourceCulture);
            }
        }

        internal static Icon _16_Queries
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_Queries", resourceCulture);
            }
        }

        internal static Icon _16_Specifications
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_Specifications", resourceCulture);
            }
        }

        internal static Icon _16_StandardCategories
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_StandardCategories", resourceCulture);
            }
        }

        internal static Icon _16_VisualNavigation
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_VisualNavigation", resourceCulture);
            }
        }

        internal static Icon App_DatabaseAdministrator
        {
            get
            {
                return (Icon)ResourceManager.GetObject("App_DatabaseAdministrator", resourceCulture);
            }
        }

        internal static Bitmap DatabaseRefresh
        {
            get
            {
                return (Bitmap)ResourceManager.GetObject("DatabaseRefresh", resourceCulture);
            }
        }

        internal static Bitmap Siemens_Splash_Background
        {
            get
            {
                return (Bitmap)ResourceManager.GetObject("Siemens_Splash_Background", resourceCulture);
            }
        }

        internal Resources()
        {
        }
    }
}
