// Stand-in for Inventor (ProgId "Inventor.Application") and its Content Center as 011 reads it. The Content
// Center is the folder Inventor\ContentCenter under the user's local application data: each folder is a
// category (the first level are libraries), each *.csv file a family whose first line holds the column headings
// and whose other lines are its rows. The stand-in opens no documents.
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Inventor
{
    public interface Application
    {
        ObjectTypeEnum Type { get; }
        Documents Documents { get; }
        ContentCenter ContentCenter { get; }
    }

    public enum ObjectTypeEnum { }

    [ProgId("Inventor.Application")]
    public class InventorApplication : Application
    {
        internal static readonly string Root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Inventor", "ContentCenter");
        public ObjectTypeEnum Type { get { return default(ObjectTypeEnum); } }
        public Documents Documents { get; } = new Documents();
        public ContentCenter ContentCenter { get; } = new ContentCenter();
    }

    public class Documents : IEnumerable
    {
        public int Count { get { return 0; } }
        public IEnumerator GetEnumerator() { return new object[0].GetEnumerator(); }
    }

    public class ContentCenter
    {
        public ContentTreeViewNode TreeViewTopNode { get { return new ContentTreeViewNode(InventorApplication.Root, null); } }
    }

    public class ContentTreeViewNode
    {
        private readonly string folder;
        internal ContentTreeViewNode(string folder, ContentTreeViewNode parent) { this.folder = folder; ParentNode = parent; }

        public ContentTreeViewNode ParentNode { get; }
        public string DisplayName { get { return Path.GetFileName(folder); } }
        public string InternalName { get { return folder.Substring(InventorApplication.Root.Length).TrimStart(Path.DirectorySeparatorChar); } }
        public Items<ContentTreeViewNode> ChildNodes { get { return new Items<ContentTreeViewNode>(Directory.Exists(folder) ? Directory.GetDirectories(folder).OrderBy(d => d).Select(d => new ContentTreeViewNode(d, this)).ToArray() : new ContentTreeViewNode[0]); } }
        public Items<ContentFamily> Families { get { return new Items<ContentFamily>(Directory.Exists(folder) ? Directory.GetFiles(folder, "*.csv").OrderBy(f => f).Select(f => new ContentFamily(f)).ToArray() : new ContentFamily[0]); } }
    }

    /// <summary>A 1-based collection.</summary>
    public class Items<T> : IEnumerable
    {
        private readonly T[] items;
        internal Items(T[] items) { this.items = items; }
        public int Count { get { return items.Length; } }
        public T this[int Index] { get { return items[Index - 1]; } }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class ContentFamily
    {
        private readonly string file;
        internal ContentFamily(string file) { this.file = file; }

        private string[][] Lines { get { return File.ReadAllLines(file).Where(l => l.Length > 0).Select(l => l.Split(',')).ToArray(); } }
        public string DisplayName { get { return Path.GetFileNameWithoutExtension(file); } }
        public string InternalName { get { return file.Substring(InventorApplication.Root.Length).TrimStart(Path.DirectorySeparatorChar); } }
        public string Description { get { return ""; } }
        public string LibraryInternalName { get { return InternalName.Split(Path.DirectorySeparatorChar)[0]; } }
        public Items<ContentTableColumn> TableColumns { get { return new Items<ContentTableColumn>(Lines[0].Select(h => new ContentTableColumn(h)).ToArray()); } }
        public Items<ContentTableRow> TableRows { get { return new Items<ContentTableRow>(Lines.Skip(1).Select(r => new ContentTableRow(r)).ToArray()); } }
    }

    /// <summary>Columns hold text and carry no units.</summary>
    public class ContentTableColumn
    {
        internal ContentTableColumn(string heading) { InternalName = DisplayHeading = heading; }
        public string InternalName { get; }
        public string DisplayHeading { get; }
        public string DataType { get { return "String"; } }
        public string Units { get { return ""; } }
    }

    public class ContentTableRow
    {
        private readonly string[] cells;
        internal ContentTableRow(string[] cells) { this.cells = cells; }
        public ContentTableCell this[int Index] { get { return new ContentTableCell(cells.ElementAtOrDefault(Index - 1) ?? ""); } }
    }

    public class ContentTableCell
    {
        internal ContentTableCell(string value) { Value = value; }
        public string Value { get; }
    }
}
