using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Resources;
using System.Runtime.CompilerServices;

namespace AlleVia.SMAP.Base.Controls
{
    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), DebuggerNonUserCode(), CompilerGenerated()]
    internal class Resources
    {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        internal Resources()
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan is null)
                    resourceMan = new ResourceManager("AlleVia.Properties.Resources", typeof(Resources).Assembly);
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

        internal static Icon _16_CaseInsensitive
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_CaseInsensitive", resourceCulture);
            }
        }

        internal static Icon _16_CaseSensitive
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_CaseSensitive", resourceCulture);
            }
        }

        internal static Icon _16_Find
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_Find", resourceCulture);
            }
        }

        internal static Icon _16_MatchNoWholeWord
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_MatchNoWholeWord", resourceCulture);
            }
        }

        internal static Icon _16_MatchWholeWord
        {
            get
            {
                return (Icon)ResourceManager.GetObject("_16_MatchWholeWord", resourceCulture);
            }
        }

        internal static Bitmap Siemens_About_Background
        {
            get
            {
                return (Bitmap)ResourceManager.GetObject("Siemens_About_Background", resourceCulture);
            }
        }
    }
}
