/*
 * Each severity is a distinct power of two, so values combine into masks. For example, Error |
 * Warning is 6.
 */
using System;

namespace AlleVia.Common.UserInterfaces.Controls
{
    [Flags]
    public enum TraceEventSeverity
    {
        Critical = 1,
        Error = 2,
        Warning = 4,
        Information = 8,
        Verbose = 16,
    }
}
