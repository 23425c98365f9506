using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Runtime.CompilerServices;

namespace AlleVia.SMAP.Base
{
    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), DebuggerNonUserCode(), CompilerGenerated()]
    public class Resources
    {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal Resources()
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan is null)
                    resourceMan = new ResourceManager("AlleVia.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public static CultureInfo Culture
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

        public static Icon _16_CaseInsensitive
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_CaseInsensitive", resourceCulture);
            }
        }

        public static Icon _16_CaseSensitive
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_CaseSensitive", resourceCulture);
            }
        }

        public static Icon _16_Find
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_Find", resourceCulture);
            }
        }

        public static Icon _16_MatchNoWholeWord
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_MatchNoWholeWord", resourceCulture);
            }
        }

        public static Icon _16_MatchWholeWord
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_MatchWholeWord", resourceCulture);
            }
        }

        public static Icon _16_Help
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_Help", resourceCulture);
            }
        }

        public static Icon _16_About
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_About", resourceCulture);
            }
        }

        public static Icon _16_Options
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_Options", resourceCulture);
            }
        }

        public static Bitmap Siemens_About_Background
        {
            get
            {
                return (Bitmap)ResourceManager.GetObject("Siemens_About_Background", resourceCulture);
            }
        }
    }
}
