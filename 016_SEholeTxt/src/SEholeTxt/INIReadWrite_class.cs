using System.Runtime.InteropServices;
using System.Text;



namespace SEholeTxt
{
    /// <summary>
    /// Every call opens the file by path, so nothing is cached between reads and writes.
    /// </summary>
    class INIReadWrite_class
    {
            private string filePath;

            [DllImport("kernel32", EntryPoint = "WritePrivateProfileString")]
            private static extern long WritePrivateProfileString(string section,
              string key, string val, string filePath);

            [DllImport("kernel32", EntryPoint = "GetPrivateProfileString")]
            private static extern int GetPrivateProfileString(string section,
              string key, string def, StringBuilder retVal,
              int size, string filePath);

            /// <summary>
            /// constructor
            /// </summary>
            /// <param name="filePath">INI file path</param>
            public INIReadWrite_class(string filePath)
            {
                // A path with no folder is looked up in the Windows directory by the profile API.
                this.filePath = filePath;
            }

            /// <summary>
            /// write the value to the speified section and key
            /// </summary>
            public void Write(string section, string key, string value)
            {
                WritePrivateProfileString(section, key, value, this.filePath);
            }

            /// <summary>
            /// read the value of the specified section and key
            /// </summary>
            public string Read(string section, string key)
            {
                // Values are read into a 255-character buffer, so longer ones come back cut short.
                // A missing file, section or key yields "".
                StringBuilder SB = new StringBuilder(255);
                GetPrivateProfileString(section, key, "", SB, 255, this.filePath);
                return SB.ToString();
            }

            /// <summary>
            /// filePath property
            /// </summary>
            public string FilePath
            {
                get { return filePath; }
                set { filePath = value; }
            }
    }
}
