// Stand-in for Solid Edge's select set (Framework SelectSet): the objects selected in a document. Clipboard
// members the project never calls throw NotSupportedException; display members do nothing.
using System;
using System.Collections;
using System.Collections.Generic;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public class SelectSetObject : SelectSet
    {
        private readonly SolidEdgeApplication app;
        private readonly Document doc;
        private readonly List<object> items = new List<object>();

        internal SelectSetObject(SolidEdgeApplication app, Document doc) { this.app = app; this.doc = doc; }

        public Application Application { get { return app; } }
        public object Parent { get { return doc; } }
        public int Count { get { return items.Count; } }
        /// <summary>
        /// Type gives the enum default here; Solid Edge reports the select set's own object type.
        /// </summary>
        public ObjectType Type { get { return default(ObjectType); } }

        public void Add(object Dispatch) { if (!items.Contains(Dispatch)) items.Add(Dispatch); }
        public void Remove(object Index) { items.RemoveAt(Convert.ToInt32(Index) - 1); }
        public void RemoveAll() { items.Clear(); }
        public object Item(object Index) { return items[Convert.ToInt32(Index) - 1]; }
        public IEnumerator GetEnumerator() { return items.ToArray().GetEnumerator(); }

        public void Copy() { throw new NotSupportedException(); }
        public void Cut() { throw new NotSupportedException(); }
        /// <summary>
        /// Delete throws here; Solid Edge deletes the selected objects.
        /// </summary>
        public void Delete() { throw new NotSupportedException(); }
        public void AddAll() { throw new NotSupportedException(); }
        public void CopyProfile() { throw new NotSupportedException(); }
        public void CutProfile() { throw new NotSupportedException(); }
        public void SuspendDisplay() { }
        public void ResumeDisplay() { }
        public void RefreshDisplay() { }
    }
}
