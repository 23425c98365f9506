using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;



namespace SEholeTxt
{
    /// <summary>
    /// Every call opens the file by path, so nothing is cached between reads and writes.
    /// </summary>
    class INIReadWrite_class
    {
            private string filePath;

            // The kernel32 profile API (Get/WritePrivateProfileString) exists only on Windows; these
            // do the same on the file itself: "[section]" lines, each followed by "key=value" lines.
            private static long WritePrivateProfileString(string section,
              string key, string val, string filePath)
            {
                List<string> lines = File.Exists(filePath) ? File.ReadAllLines(filePath).ToList() : new List<string>();
                int start, end, at = FindKey(lines, section, key, out start, out end);
                if (at >= 0)
                    lines[at] = key + "=" + val;
                else
                {
                    if (start < 0)
                    {
                        lines.Add("[" + section + "]");
                        end = lines.Count;
                    }
                    while (end > start + 1 && lines[end - 1].Trim().Length == 0)
                        end--;
                    lines.Insert(end, key + "=" + val);
                }
                File.WriteAllLines(filePath, lines);
                return 1;
            }

            private static int GetPrivateProfileString(string section,
              string key, string def, StringBuilder retVal,
              int size, string filePath)
            {
                List<string> lines = File.Exists(filePath) ? File.ReadAllLines(filePath).ToList() : new List<string>();
                int start, end, at = FindKey(lines, section, key, out start, out end);
                string value = at < 0 ? def : lines[at].Substring(lines[at].IndexOf('=') + 1).Trim();
                retVal.Clear().Append(value.Length < size ? value : value.Substring(0, size - 1));
                return retVal.Length;
            }

            /// <summary>
            /// Line of the key within the section, or -1; start is the section's header line (-1 if
            /// none) and end the line after the section.
            /// </summary>
            private static int FindKey(List<string> lines, string section, string key, out int start, out int end)
            {
                int at = -1;
                start = lines.FindIndex(l => l.Trim().Equals("[" + section + "]", StringComparison.OrdinalIgnoreCase));
                for (end = start + 1; start >= 0 && end < lines.Count && !lines[end].TrimStart().StartsWith("["); end++)
                {
                    int eq = lines[end].IndexOf('=');
                    if (at < 0 && eq > 0 && lines[end].Substring(0, eq).Trim().Equals(key, StringComparison.OrdinalIgnoreCase))
                        at = end;
                }
                return at;
            }

            /// <summary>
            /// constructor
            /// </summary>
            /// <param name="filePath">INI file path</param>
            public INIReadWrite_class(string filePath)
            {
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
