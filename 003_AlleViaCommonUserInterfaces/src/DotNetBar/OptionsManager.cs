/*
 * Persists the toolbar button style, the style manager's tint and style, and the interface
 * language as text settings. Subscribers of SettingSaving and SettingLoading may take over any
 * key; keys they leave are written to or read from the roaming settings store. SaveStyleOptions
 * writes the five keys and then saves both stores. LoadStyleOptions reads the same keys, applies
 * them to PanelToolbar and the style manager, and returns the language. When a stored value does
 * not parse, a fixed default is used instead.
 */
using System;
using System.Drawing;
using AlleVia.Common.Controls.Extensions;
using AlleVia.Common.Messaging;
using AlleVia.Common.Persistence;

namespace AlleVia.Common.UserInterfaces.DotNetBar {
    public static class OptionsManager {
        internal const string BUTTON_STYLE = "AppButtonTextIcon";
        internal const string APP_THEME = "AppTheme";
        internal const string APP_THEME_COLOR = "AppThemeColor";
        internal const string APP_THEME_COLOR_EMPTY = "AppThemeColorEmpty";
        internal const string USER_INTERFACE_LANGUAGE_SETTINGS_KEY = "UserInterfaceLanguage";

        public static event EventHandler<SettingEventArgs> SettingSaving;
        public static event EventHandler<SettingEventArgs> SettingLoading;
        #region Methods

        /// <summary>
        /// Raises SettingSaving with the key and value. A handler that sets Handled keeps the value
        /// out of the roaming store, and the return value reports whether that happened.
        /// </summary>
        private static bool SaveSetting(string key, string value) {
            var args = new SettingEventArgs(key) {Value = value};

            if (SettingSaving != null)
                SettingSaving(typeof (OptionsManager), args);

            if (!args.Handled)
                SettingsManager.Roaming[key, false] = value;

            return args.Handled;
        }

        private static string LoadSetting(string key) {
            var args = new SettingEventArgs(key);

            if (SettingLoading != null)
                SettingLoading(typeof (OptionsManager), args);

            // When a handler sets Handled, its Value is returned even if it is null; otherwise the
            // roaming store is read.
            return args.Handled ? args.Value : SettingsManager.Roaming[key, false];
        }

        #region Styling

        public static void SaveStyleOptions(DevComponents.DotNetBar.StyleManager styleManager, Language language) {
            var bo = SaveSetting(BUTTON_STYLE, ((int)PanelToolbar.ToolbarButtonStyle).ToString());
            // SaveSetting sits to the left of || so it is always called. With bo on the left, the
            // first handled key would short-circuit and skip every later save.
            bo = SaveSetting(APP_THEME_COLOR, styleManager.ManagerColorTint.ToArgb().ToString()) || bo;
            // Emptiness is stored as its own key because Color.Empty gives an ARGB of 0, and
            // Color.FromArgb(0) on load would not be Empty.
            bo = SaveSetting(APP_THEME_COLOR_EMPTY, styleManager.ManagerColorTint.IsEmpty ? "EMPTY" : "COLOR") || bo;
            bo = SaveSetting(APP_THEME, ((int)styleManager.ManagerStyle).ToString()) || bo;
            bo = SaveSetting(USER_INTERFACE_LANGUAGE_SETTINGS_KEY, language.ToString()) || bo;
            // The settings stores are saved every time, since the keys no handler took were written to them.
            SettingsManager.Roaming.Save();
            SettingsManager.Local.Save();
        }

        public static void LoadStyleOptions(DevComponents.DotNetBar.StyleManager styleManager, System.Windows.Forms.Control.ControlCollection controls, out Language language) {
            // If any step below throws, the remaining settings stay unchanged and language keeps
            // Default.
            language = Language.Default;
            try {
                var bs = PanelToolbar.ToolbarButtonStyle;
                int bsi;
                bs = int.TryParse(LoadSetting(BUTTON_STYLE), out bsi) ? (DevComponents.DotNetBar.eButtonStyle)bsi : DevComponents.DotNetBar.eButtonStyle.Default;
                // Sets the static style first, then restyles every PanelToolbar nested anywhere
                // under controls.
                PanelToolbar.ChangeBarButtonStyle(controls, bs);

                var emptyColor = LoadSetting(APP_THEME_COLOR_EMPTY) == "EMPTY";
                int ac;
                // A stored EMPTY flag wins over the number: for example, "EMPTY" together with "0"
                // yields Color.Empty. An unparsable color also gives Color.Empty.
                styleManager.ManagerColorTint = !emptyColor && int.TryParse(LoadSetting(APP_THEME_COLOR), out ac) ? Color.FromArgb(ac) : Color.Empty;

                int ms;
                styleManager.ManagerStyle = int.TryParse(LoadSetting(APP_THEME), out ms) ? (DevComponents.DotNetBar.eStyle)ms : DevComponents.DotNetBar.eStyle.Office2016;
                Language l = Language.Default;
                Enum.TryParse(LoadSetting(USER_INTERFACE_LANGUAGE_SETTINGS_KEY), out l);
                // A Default result, including a stored "Default", becomes English.
                language = l != Language.Default ? l : Language.English;
            } catch {}
        }
        #endregion Styling

        #endregion Methods
    }
}
