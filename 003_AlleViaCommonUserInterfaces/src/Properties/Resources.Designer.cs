namespace AlleVia.Common.UserInterfaces.Properties
{
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Globalization;
    using System.Reflection;
    using System.Resources;
    using System.Runtime.CompilerServices;

    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [DebuggerNonUserCode]
    internal class Resources
    {
        private static System.Globalization.CultureInfo resourceCulture;
        private static System.Resources.ResourceManager resourceMan;

        internal Resources()
        {
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static System.Globalization.CultureInfo Culture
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

        internal static Icon _16_ResetFilter
        {
            get
            {
                return (Icon) ResourceManager.GetObject("_16_ResetFilter", resourceCulture);
            }
        }

        internal static Icon About_16
        {
            get
            {
                return (Icon) ResourceManager.GetObject("About_16", resourceCulture);
            }
        }

        internal static string AlleVia_Common_UserInterfaces
        {
            get
            {
                return ResourceManager.GetString("AlleVia_Common_UserInterfaces", resourceCulture);
            }
        }

        internal static string AlleVia_Common_UserInterfaces_Enums_STRINGS
        {
            get
            {
                return ResourceManager.GetString("AlleVia_Common_UserInterfaces_Enums_STRINGS", resourceCulture);
            }
        }

        internal static string AlleVia_Common_UserInterfaces_STRINGS
        {
            get
            {
                return ResourceManager.GetString("AlleVia_Common_UserInterfaces_STRINGS", resourceCulture);
            }
        }

        internal static Icon CancelButton
        {
            get
            {
                return (Icon) ResourceManager.GetObject("CancelButton", resourceCulture);
            }
        }

        internal static Icon Help_16
        {
            get
            {
                return (Icon) ResourceManager.GetObject("Help_16", resourceCulture);
            }
        }

        internal static Icon Info_16
        {
            get
            {
                return (Icon) ResourceManager.GetObject("Info_16", resourceCulture);
            }
        }

        internal static Icon InfoWarning_16
        {
            get
            {
                return (Icon) ResourceManager.GetObject("InfoWarning_16", resourceCulture);
            }
        }

        internal static Icon OKButton
        {
            get
            {
                return (Icon) ResourceManager.GetObject("OKButton", resourceCulture);
            }
        }

        internal static Icon Options_16
        {
            get
            {
                return (Icon) ResourceManager.GetObject("Options_16", resourceCulture);
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    System.Resources.ResourceManager manager = new System.Resources.ResourceManager("AlleVia.Common.UserInterfaces.Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = manager;
                }
                return resourceMan;
            }
        }
    }
}
