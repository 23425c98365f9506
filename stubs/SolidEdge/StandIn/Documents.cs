// Stand-in for Solid Edge's Documents collection: opens document files (the kind follows the extension),
// creates new documents from a template, and keeps the active one.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public class DocumentsObject : Documents
    {
        private readonly SolidEdgeApplication app;
        private readonly List<Document> docs = new List<Document>();
        private int created;

        internal DocumentsObject(SolidEdgeApplication app) { this.app = app; }

        internal Document Active { get; private set; }

        public int Count { get { return docs.Count; } }
        public string TemplatePath { get { return Install.Folder("Template"); } }

        public object Item(object Index)
        {
            Document d = Index is string ? docs.FirstOrDefault(x => string.Equals(x.Name, (string)Index, StringComparison.OrdinalIgnoreCase)) : docs.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            if (d == null) throw new COMException("No document " + Index);
            return d;
        }

        /// <summary>A document already open is returned as it is.</summary>
        public object Open(string Filename, object Flags = null)
        {
            string full = Path.GetFullPath(DocumentFile.LocalPath(Filename));
            Document d = docs.FirstOrDefault(x => string.Equals(x.FullName, full, StringComparison.OrdinalIgnoreCase));
            if (d == null)
            {
                // A path with no file makes DocumentFile.Load throw FileNotFoundException here,
                // whereas Solid Edge, called through COM interop, reports a failed open as a
                // COMException.
                d = Create(Path.GetExtension(full), full, DocumentFile.Load(full));
                d.ReadOnly = (File.GetAttributes(full) & FileAttributes.ReadOnly) != 0;
                docs.Add(d);
            }
            Active = d;
            return d;
        }

        /// <summary>ProgID names the kind ("SolidEdge.PartDocument" ...); a template's data is copied in.</summary>
        public object Add(string ProgID, object TemplateDoc = null)
        {
            string kind = ProgID.Contains("SheetMetal") ? ".psm" : ProgID.Contains("Weldment") ? ".pwd" : ProgID.Contains("Assembly") ? ".asm" : ProgID.Contains("Draft") ? ".dft" : ".par";
            string template = TemplateDoc as string;
            DocumentFile data = string.IsNullOrEmpty(template) ? DocumentFile.New() : DocumentFile.Load(template);
            Document d = Create(kind, kind.Substring(1).ToUpperInvariant() + (++created), data);
            docs.Add(d);
            Active = d;
            return d;
        }

        /// <summary>A document read from its file without opening it in the session.</summary>
        internal Document Load(string fileName)
        {
            string full = Path.GetFullPath(DocumentFile.LocalPath(fileName));
            return docs.FirstOrDefault(x => string.Equals(x.FullName, full, StringComparison.OrdinalIgnoreCase)) ?? Create(Path.GetExtension(full), full, DocumentFile.Load(full));
        }

        internal void Activate(Document d) { Active = d; }

        internal void Remove(Document d)
        {
            docs.Remove(d);
            if (Active == d) Active = docs.LastOrDefault();
        }

        internal void CloseAll() { foreach (Document d in docs.ToList()) d.Close(); }

        private Document Create(string extension, string fullName, DocumentFile data)
        {
            switch (extension.ToLowerInvariant())
            {
                case ".psm": return new SolidEdge.Part.Interop.SheetMetalDocument(app, fullName, data);
                case ".pwd": return new SolidEdge.Part.Interop.WeldmentDocument(app, fullName, data);
                case ".asm": return new SolidEdge.Assembly.Interop.AssemblyDocument(app, fullName, data);
                case ".dft": return new SolidEdge.Draft.Interop.DraftDocument(app, fullName, data);
                default: return new SolidEdge.Part.Interop.PartDocument(app, fullName, data);
            }
        }

        public IEnumerator GetEnumerator() { return docs.ToList().GetEnumerator(); }
    }
}
