// Stand-in for Solid Edge's event connection points: the application is a connection-point container whose
// points (one per event interface) keep the sinks advised on them; the stand-in raises an event by calling
// the method of that name once on each sink (a sink advised for several interfaces counts once).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices.ComTypes;

namespace SolidEdge.StandIn
{
    public class ConnectionPoints : IConnectionPointContainer
    {
        private readonly Dictionary<Guid, EventConnectionPoint> points = new Dictionary<Guid, EventConnectionPoint>();

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            EventConnectionPoint p;
            if (!points.TryGetValue(riid, out p)) points[riid] = p = new EventConnectionPoint(this, riid);
            ppCP = p;
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotSupportedException(); }

        /// <summary>Calls the method on every sink that has it, a sink failing (as one does to leave a dialog to the
        /// program) being passed over; by-reference arguments come back in args.</summary>
        internal void Raise(string method, params object[] args)
        {
            foreach (object sink in points.Values.SelectMany(p => p.Sinks).Distinct().ToList())
            {
                MethodInfo m = sink.GetType().GetMethod(method);
                try { if (m != null) m.Invoke(sink, args); }
                catch (TargetInvocationException) { }
            }
        }
    }

    public class EventConnectionPoint : IConnectionPoint
    {
        private readonly IConnectionPointContainer container;
        private readonly Guid iid;
        private readonly Dictionary<int, object> sinks = new Dictionary<int, object>();
        private int lastCookie;

        internal EventConnectionPoint(IConnectionPointContainer container, Guid iid) { this.container = container; this.iid = iid; }

        internal IEnumerable<object> Sinks { get { return sinks.Values; } }

        public void Advise(object pUnkSink, out int pdwCookie) { sinks[pdwCookie = ++lastCookie] = pUnkSink; }
        public void Unadvise(int dwCookie) { sinks.Remove(dwCookie); }
        public void GetConnectionInterface(out Guid pIID) { pIID = iid; }
        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { ppCPC = container; }
        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotSupportedException(); }
    }
}
