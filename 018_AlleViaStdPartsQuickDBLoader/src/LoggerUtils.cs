/*
 * Shows progress messages on the console under a title line built from the program assembly. Once
 * Init has run, it also appends each WriteLog message to a log file with a timestamp. Init must
 * run before any write, because the title comes from the stored program type.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace AlleVia.StdParts.QuickDBLoader
{
    public class LoggerUtils
    {
        /// <summary>
        /// Day, month, four-digit year, then the hour without a leading zero and two-digit minutes.
        /// </summary>
        private const string MSG_LINE_DATE_FORMAT = "dd/MM/yyyy H:mm";

        /// <summary>
        /// Makes WriteLog calls take turns so console and file output don't interleave; direct
        /// calls to WriteInConsoleWithAppHeader are not locked.
        /// </summary>
        private static readonly object writeLoglocker = new object();

        private static string _logFullName = null;
        private static Type _programType = null;
        private static bool _writeOnFileSystem = false;
        public static void Init(Type programType, string logName)
        {
            _programType = programType;
            SettingsUtils.GetGlobalLogFullName(logName, out _logFullName);
            // File output starts only after the log path is resolved; GetGlobalLogFullName throws
            // first if the temp folder is missing.
            _writeOnFileSystem = true;
        }
        public static void WriteLog(string message, bool includeWriteToConsole = true)
        {
            lock (writeLoglocker)
            {
                if (includeWriteToConsole)
                {
                    WriteInConsoleWithAppHeader(message);
                }
                if (_writeOnFileSystem)
                {
                    // The file is opened, appended and closed for each message, so nothing stays
                    // open between writes.
                    using (StreamWriter sw = File.AppendText(_logFullName))
                    {
                        string logLine = System.DateTime.Now.ToString(MSG_LINE_DATE_FORMAT) + ": " + message;
                        sw.WriteLine(logLine);
                    }
                }
            }
        }
        /// <summary>
        /// Clears the console on every call (unless the output is redirected, where Clear throws), so
        /// only the title and the newest message are ever on screen.
        /// </summary>
        public static void WriteInConsoleWithAppHeader(string message)
        {
            AssemblyTitleAttribute assemblyTitle = _programType.Assembly.GetCustomAttributes(typeof(AssemblyTitleAttribute)).SingleOrDefault() as AssemblyTitleAttribute;
            Version version = _programType.Assembly.GetName().Version;

            if (!Console.IsOutputRedirected) Console.Clear();
            Console.WriteLine(assemblyTitle?.Title + " " + version + Environment.NewLine);
            Console.WriteLine(message + Environment.NewLine);
        }
    }
}
