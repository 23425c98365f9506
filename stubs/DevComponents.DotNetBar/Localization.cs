// Stand-in for DotNetBar (DevComponents.DotNetBar): the localization hook through which an application supplies the
// library's own captions. Only what the project calls.
using System;

namespace DevComponents.DotNetBar
{
    /// <summary>Keys of the library's captions and the event that asks the application for their text.</summary>
    public static class LocalizationKeys
    {
        public const string ColorPickerThemeColorsLabel = "ColorPickerThemeColorsLabel";
        public const string ColorPickerStandardColorsLabel = "ColorPickerStandardColorsLabel";

        public static event EventHandler<LocalizeEventArgs> LocalizeString;
    }

    /// <summary>A caption asked for by key; a handler that sets Handled supplies LocalizedValue.</summary>
    public class LocalizeEventArgs : EventArgs
    {
        public string Key { get; set; }
        public string LocalizedValue { get; set; }
        public bool Handled { get; set; }
    }
}
