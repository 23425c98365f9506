/*
 * Connects this library to localization. One part answers DotNetBar's LocalizeString event for two
 * colour picker labels by looking them up through LRS. The other part adds a resource provider to
 * an LRS instance. Each setup step is guarded by a lock and a flag, so it runs at most once per
 * process.
 */
namespace AlleVia.Common.UserInterfaces
{
    using AlleVia.Common.UserInterfaces.Properties;
    using AlleVia.Common.LangResImpl;
    using DevComponents.DotNetBar;
    using System;
    using System.Collections.Generic;
    using AlleVia.Common.UserInterfaces;

    public static class Utilities
    {
        /// <summary>
        /// Lazy delays each LRS lookup until DotNetBar first asks for that key and then keeps the
        /// result, so a language change in LRS afterwards does not change a value already read.
        /// </summary>
        private static Dictionary<string, Lazy<string>> localizedDotNetBarKeys = new Dictionary<string, Lazy<string>>
        {
            {
                LocalizationKeys.ColorPickerThemeColorsLabel,
                new Lazy<string>(() => Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "StyleOptions.ThemeColors", "#Theme Colors"])
            },
            {
                LocalizationKeys.ColorPickerStandardColorsLabel,
                new Lazy<string>(() => Singleton<LRS>.Instance[Constants.LRS_NAMESPACE, "StyleOptions.StandardColors", "#Standard Color"])
            }
        };
        private static object localizationEventAttachedLocker = new object();
        private static bool localizationEventAttached = false;
        private static object userInterfacesResourceProviderLocker = new object();
        private static bool userInterfacesResourceProviderAdded = false;

        internal static void AttachToDotNetBarLocalizationEvent()
        {
            lock (localizationEventAttachedLocker)
            {
                if (localizationEventAttached)
                {
                    return;
                }
                // Handled is set only for keys in the map; any other key is left for other
                // handlers.
                LocalizationKeys.LocalizeString += (sender, e) =>
                {
                    if (localizedDotNetBarKeys.ContainsKey(e.Key))
                    {
                        e.LocalizedValue = localizedDotNetBarKeys[e.Key].Value;
                        e.Handled = true;
                    }
                };
                // The flag is set inside the lock after the handler is attached, so concurrent
                // callers cannot attach the handler twice.
                localizationEventAttached = true;
            }
        }

        public static void AddUserInterfacesResourceProvider(LRS instance)
        {
            lock (userInterfacesResourceProviderLocker)
            {
                // After the first call, later calls return here even when they pass a different
                // LRS instance, so only the first instance gets the provider.
                if (userInterfacesResourceProviderAdded)
                {
                    return;
                }
                // The three names are paired by position with the three resource strings from
                // Properties.Resources.
                instance.AddProvider(new ResourceProvider(new string[] { 
                    "AlleVia.Common.UserInterfaces-STRINGS", 
                    "AlleVia.Common.UserInterfaces", 
                    "AlleVia.Common.UserInterfaces.Enums-STRINGS" }, new string[] { 
                    AlleVia.Common.UserInterfaces.Properties.Resources.AlleVia_Common_UserInterfaces_STRINGS, 
                    AlleVia.Common.UserInterfaces.Properties.Resources.AlleVia_Common_UserInterfaces, 
                    AlleVia.Common.UserInterfaces.Properties.Resources.AlleVia_Common_UserInterfaces_Enums_STRINGS }));
                userInterfacesResourceProviderAdded = true;
            }
        }
    }
}
