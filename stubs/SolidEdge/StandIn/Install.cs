// Stand-in for the Solid Edge installation: where the stand-in program keeps its folders. Paths below the root
// use '\' as the real program's do (Mono follows them with MONO_IOMAP=all).
using System;
using System.IO;

namespace SolidEdge.StandIn
{
    internal static class Install
    {
        internal static readonly string Root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "SolidEdge");
        internal const string Version = "103.00.00.000";
        internal static string Folder(string relative) { return Root + "\\" + relative; }
    }
}
