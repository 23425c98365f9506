using System;
using System.Diagnostics;

namespace AlleVia.SMAP.PFCOM
{
    /// <summary>
    /// Where PFCOM reports the exceptions it catches and carries on after: each goes to the trace listeners.
    /// </summary>
    internal class Stalker
    {
        public void Catch(Exception ex)
        {
            Trace.TraceError(ex.ToString());
        }
    }
}
