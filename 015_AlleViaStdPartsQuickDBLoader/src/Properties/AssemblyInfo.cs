using System.Reflection;

// LoggerUtils shows the title above every message.
[assembly: AssemblyTitle("Quick DB Loader")]
