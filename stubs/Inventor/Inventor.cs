// Stand-in for Inventor (ProgId "Inventor.Application") and its Content Center as 011 reads it. The Content
// Center is the folder Inventor\ContentCenter under the user's local application data: each folder is a
// category (the first level are libraries), each *.csv file a family whose first line holds the column headings
// and whose other lines are its rows; a family's parts are copies of the part of the same name beside it (or new
// empty part files), made in Inventor\ContentCenterFiles. Part documents are compound files; an iPart factory
// keeps its table in the stream "iPartTable" (lines as in a family) and makes its members as copies of itself in
// the folder of the factory's name beside it.
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using OpenMcdf;

namespace Inventor
{
    public interface Application
    {
        Documents Documents { get; }
        ContentCenter ContentCenter { get; }
    }

    [ProgId("Inventor.Application")]
    public class InventorApplication : Application
    {
        internal static readonly string Root = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Inventor", "ContentCenter");
        public Documents Documents { get; } = new Documents();
        public ContentCenter ContentCenter { get; } = new ContentCenter();
    }

    public class Documents
    {
        internal readonly System.Collections.Generic.List<PartDocument> open = new System.Collections.Generic.List<PartDocument>();
        public int Count { get { return open.Count; } }

        public PartDocument Open(string FullDocumentName, bool OpenVisible = true)
        {
            if (!File.Exists(FullDocumentName)) throw new FileNotFoundException("File not found", FullDocumentName);
            var d = new PartDocument(this, FullDocumentName);
            open.Add(d);
            return d;
        }
    }

    public class PartDocument
    {
        private readonly Documents documents;
        internal readonly string FullFileName;
        internal PartDocument(Documents documents, string file) { this.documents = documents; FullFileName = file; }
        public PartComponentDefinition ComponentDefinition { get { return new PartComponentDefinition(this); } }
        public void Close(bool SkipSave = false) { documents.open.Remove(this); }
    }

    public class PartComponentDefinition
    {
        private readonly PartDocument doc;
        internal PartComponentDefinition(PartDocument doc) { this.doc = doc; }
        public iPartFactory iPartFactory { get { return PartTable.Read(doc.FullFileName) != null ? new iPartFactory(doc.FullFileName) : null; } }
    }

    public class iPartFactory
    {
        private readonly string file;
        internal iPartFactory(string file) { this.file = file; }
        private string[][] Lines { get { return PartTable.Read(file); } }
        public Items<iPartTableColumn> TableColumns { get { return new Items<iPartTableColumn>(Lines[0].Select(h => new iPartTableColumn(h)).ToArray()); } }
        public Items<iPartTableRow> TableRows { get { return new Items<iPartTableRow>(Lines.Skip(1).Select(r => new iPartTableRow(r)).ToArray()); } }

        /// <summary>Makes the member's file (a copy of the factory) and returns its name.</summary>
        public string CreateMember(iPartTableRow Row)
        {
            string dir = Path.Combine(Path.GetDirectoryName(file), Path.GetFileNameWithoutExtension(file));
            Directory.CreateDirectory(dir);
            string member = Path.Combine(dir, Row.MemberName + Path.GetExtension(file));
            File.Copy(file, member, true);
            return member;
        }
    }

    public class iPartTableColumn
    {
        internal iPartTableColumn(string heading) { Heading = heading; }
        public string Heading { get; }
    }

    /// <summary>The first cell is the member name.</summary>
    public class iPartTableRow : ContentTableRow
    {
        internal iPartTableRow(string[] cells) : base(cells) { MemberName = cells[0]; }
        public string MemberName { get; }
    }

    internal static class PartTable
    {
        internal static string[][] Lines(string text) { return text.Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l.Length > 0).Select(l => l.Split(',')).ToArray(); }

        /// <summary>The iPart table of a part file, or null.</summary>
        internal static string[][] Read(string file)
        {
            try
            {
                using (var root = RootStorage.OpenRead(file))
                using (var s = root.OpenStream("iPartTable"))
                using (var r = new StreamReader(s)) return Lines(r.ReadToEnd());
            }
            catch (Exception) { return null; }
        }
    }

    public class ContentCenter
    {
        public ContentTreeViewNode TreeViewTopNode { get { return new ContentTreeViewNode(InventorApplication.Root, null); } }
        public CategoryManager CategoryManager { get { return new CategoryManager(); } }
        public FamilyManager FamilyManager { get { return new FamilyManager(); } }
    }

    /// <summary>Categories have no icons here: the names are empty.</summary>
    public class CategoryManager
    {
        public string[] GetCategoryIcons(ref string[] InternalNames) { return InternalNames.Select(n => "").ToArray(); }
    }

    /// <summary>A family's thumbnail is the .jpg of its name beside it, else a blank one made in the thumbnail folder.</summary>
    public class FamilyManager
    {
        public string[] GetFamilyThumbnails(ref string[] InternalNames, string LibraryInternalName, bool Refresh)
        {
            return InternalNames.Select(n =>
            {
                string jpg = Path.ChangeExtension(Path.Combine(InventorApplication.Root, n), ".jpg");
                if (File.Exists(jpg)) return jpg;
                string blank = Path.Combine(InventorApplication.Root, "..", "Thumbnails", "blank.jpg");
                if (!File.Exists(blank))
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(blank));
                    using (var b = new System.Drawing.Bitmap(48, 48)) b.Save(blank, System.Drawing.Imaging.ImageFormat.Jpeg);
                }
                return blank;
            }).ToArray();
        }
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

        private string[][] Lines { get { return PartTable.Lines(File.ReadAllText(file)); } }
        public string DisplayName { get { return Path.GetFileNameWithoutExtension(file); } }
        public string InternalName { get { return file.Substring(InventorApplication.Root.Length).TrimStart(Path.DirectorySeparatorChar); } }
        public string Description { get { return ""; } }
        public string LibraryInternalName { get { return InternalName.Split(Path.DirectorySeparatorChar)[0]; } }
        public Items<ContentTableColumn> TableColumns { get { return new Items<ContentTableColumn>(Lines[0].Select(h => new ContentTableColumn(h)).ToArray()); } }
        public Items<ContentTableRow> TableRows { get { return new Items<ContentTableRow>(Lines.Skip(1).Select(r => new ContentTableRow(r)).ToArray()); } }

        /// <summary>Makes the part of a row (named by its first cell) and returns its file name.</summary>
        public string CreateMember(ContentTableRow Row)
        {
            string dir = Path.Combine(InventorApplication.Root, "..", "ContentCenterFiles", Path.ChangeExtension(InternalName, null));
            Directory.CreateDirectory(dir);
            string part = Path.GetFullPath(Path.Combine(dir, Row[1].Value + ".ipt"));
            string template = Path.ChangeExtension(file, ".ipt");
            if (File.Exists(template)) File.Copy(template, part, true);
            else using (RootStorage.Create(part)) { }
            return part;
        }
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
