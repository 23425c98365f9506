// Stand-in for Solid Edge's Revision Manager (ProgId "RevisionManager.Application", type library
// SolidEdge.RevisionManager.Interop): opens document files and lists their links, which are the files an
// assembly places or a drawing shows (the occurrences kept in the stand-in's document file). A link's path can
// be changed and the links saved back into the document.
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using SolidEdge.StandIn;

namespace SolidEdge.RevisionManager.Interop
{
    /// <summary>The status a feature reports; the CAD check counts every other value as a failed feature.</summary>
    public enum FeatureStatusConstants { rmFeatureStatusOK = 1216476310 }

    public interface IRMgrApp
    {
        object DisplayAlerts { get; set; }
        object Open(string FileName);
    }

    public interface IDocAuto
    {
        string FullName { get; }
        string AbsolutePath { get; }
        LinkedDocumentsByType LinkedDocuments { get; }
        void SetPath(string NewPath);
    }

    public interface ILinkedDocsAuto
    {
        int Count { get; }
        object this[int Index] { get; }
    }

    public enum LinkTypeConstants { igLinkMain, igDerivedLink, igUpdateReferencesLink, rmLinkTypeAll, rmLinkTypeError, rmLinkTypeMissing, igLinkDrawings }

    [ProgId("RevisionManager.Application")]
    public class Application : IRMgrApp
    {
        public bool Visible { get; set; }
        public object DisplayAlerts { get; set; } = true;
        public Document Open(string FileName) { return new Document(null, null, FileName); }
        object IRMgrApp.Open(string FileName) { return Open(FileName); }
        public void Quit() { }
    }

    /// <summary>A document file, or a link of one (then Parent and Link are set).</summary>
    public class Document : IDocAuto
    {
        private readonly Document parent;
        private readonly OccurrenceData link;
        private readonly string path;
        private DocumentFile data;

        internal Document(Document parent, OccurrenceData link, string path) { this.parent = parent; this.link = link; this.path = path; }

        internal DocumentFile Data { get { return data ?? (data = DocumentFile.Load(path)); } }
        public string FullName { get { return link == null ? path : link.FileName; } }
        public string AbsolutePath { get { return Path.GetFullPath(DocumentFile.LocalPath(FullName)); } }
        public LinkedDocumentsByType LinkedDocuments { get { return new LinkedDocumentsByType(this); } }

        public LinkedDocuments get_LinkedDocuments(object LinkType) { return new LinkedDocuments(this, (LinkTypeConstants)Convert.ToInt32(LinkType)); }

        /// <summary>Points this link at another file; SaveAllLinks on the parent writes it.</summary>
        public void SetPath(string NewPath) { link.FileName = NewPath; }

        public void SaveAllLinks() { Data.Save(path); }

        /// <summary>Copies the document's file.</summary>
        public void Copy(string NewName) { File.Copy(DocumentFile.LocalPath(FullName), DocumentFile.LocalPath(NewName), true); }
    }

    public class LinkedDocumentsByType
    {
        private readonly Document doc;
        internal LinkedDocumentsByType(Document doc) { this.doc = doc; }
        public LinkedDocuments this[LinkTypeConstants LinkType] { get { return doc.get_LinkedDocuments(LinkType); } }
    }

    /// <summary>Main and "all" links are every placed file; missing ones those whose file does not exist;
    /// the stand-in knows no derived, reference-update or error links.</summary>
    public class LinkedDocuments : ILinkedDocsAuto, IEnumerable
    {
        private readonly Document[] links;

        internal LinkedDocuments(Document doc, LinkTypeConstants type)
        {
            var all = doc.Data.Occurrences.Select(o => new Document(doc, o, o.FileName));
            if (type == LinkTypeConstants.rmLinkTypeMissing) all = all.Where(d => !File.Exists(DocumentFile.LocalPath(d.FullName)));
            else if (type != LinkTypeConstants.igLinkMain && type != LinkTypeConstants.rmLinkTypeAll) all = Enumerable.Empty<Document>();
            links = all.ToArray();
        }

        public int Count { get { return links.Length; } }
        public Document get_Item(int Index) { return links[Index - 1]; }
        [System.Runtime.CompilerServices.IndexerName("Links")]
        public Document this[int Index] { get { return links[Index - 1]; } }
        object ILinkedDocsAuto.this[int Index] { get { return links[Index - 1]; } }
        public IEnumerator GetEnumerator() { return links.GetEnumerator(); }
    }
}
