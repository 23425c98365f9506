using Microsoft.Win32;

namespace SEholeTxt
{
    static class RegistryHelpers
    {
        /// <summary>Opens the key below HKEY_LOCAL_MACHINE for reading; null when it does not exist.</summary>
        public static RegistryKey GetRegistryKey(string keyPath)
        {
            return Registry.LocalMachine.OpenSubKey(keyPath);
        }
    }
}
