/*
 * Event data passing a setting key, set once at construction, plus a writable value and handled
 * flag.
 */
namespace AlleVia.Common.UserInterfaces.DotNetBar
{
    public sealed class SettingEventArgs
    {
        public string Key { get; private set; }
        public string Value { get; set; }
        public bool Handled { get; set; }
        public SettingEventArgs(string key) { Key = key; }
    }
}
