// Stand-in for Solid Edge's Draft type library (SolidEdge.Draft.Interop): draft documents with a working and a
// background section, each holding the sheets named in the document file (sheet name and, for a working
// sheet, its background), and the links to the models the drawing shows.
using System;
using System.Collections;
using System.Linq;
using SolidEdge.Framework.Interop;
using SolidEdge.StandIn;

namespace SolidEdge.Draft.Interop
{
    public class DraftDocument : Document
    {
        internal DraftDocument(SolidEdgeApplication app, string fullName, DocumentFile data) : base(app, fullName, data) { }
        public DocumentTypeConstants Type { get { return DocumentTypeConstants.igDraftDocument; } }

        public SheetSectionTypeConstants ActiveSectionType { get; set; } = SheetSectionTypeConstants.igWorkingSection;
        public Sections Sections { get { return new Sections(this); } }
        public Section ActiveSection { get { return new Section(this, ActiveSectionType == SheetSectionTypeConstants.igBackgroundSection); } }
        public Sheets Sheets { get { return new Section(this, false).Sheets; } }
        /// <summary>
        /// ActiveSheet is always the first working sheet. Sheet.Activate only switches
        /// ActiveSectionType here, unlike Solid Edge, where the activated sheet becomes the active
        /// one.
        /// </summary>
        public Sheet ActiveSheet { get { return Sheets.Count == 0 ? null : Sheets.Item(1); } }
        public ModelLinks ModelLinks { get { return new ModelLinks(this); } }
        public PartsLists PartsLists { get { return new PartsLists(); } }
    }

    public class Sections
    {
        private readonly DraftDocument doc;
        internal Sections(DraftDocument doc) { this.doc = doc; }
        /// <summary>1 or "Sections1" is the working section, 2 or "Backgrounds" the background one.</summary>
        public Section Item(object Index) { return new Section(doc, Index is string ? (string)Index == "Backgrounds" : Convert.ToInt32(Index) == 2); }
    }

    public class Section
    {
        private readonly DraftDocument doc;
        private readonly bool background;
        internal Section(DraftDocument doc, bool background) { this.doc = doc; this.background = background; }
        public Sheets Sheets { get { return new Sheets(doc, background); } }
    }

    public class Sheets
    {
        private readonly DraftDocument doc;
        private readonly bool background;
        internal Sheets(DraftDocument doc, bool background) { this.doc = doc; this.background = background; }

        private System.Collections.Generic.List<SheetData> List { get { return doc.Data.Sheets.Where(s => s.IsBackground == background).ToList(); } }
        public int Count { get { return List.Count; } }

        public Sheet Item(object Index)
        {
            SheetData s = Index is string ? List.FirstOrDefault(x => x.Name == (string)Index) : List.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            // A bad index or an unknown name throws ArgumentOutOfRangeException here, while Solid
            // Edge, called through COM, raises a COMException.
            if (s == null) throw new ArgumentOutOfRangeException("Index");
            return new Sheet(doc, s);
        }
    }

    public class Sheet
    {
        private readonly DraftDocument doc;
        private readonly SheetData s;
        internal Sheet(DraftDocument doc, SheetData s) { this.doc = doc; this.s = s; }
        public string Name { get { return s.Name; } set { s.Name = value; } }
        public Sheet Background
        {
            get { SheetData b = doc.Data.Sheets.FirstOrDefault(x => x.IsBackground && x.Name == s.Background); return b == null ? null : new Sheet(doc, b); }
            set { s.Background = value == null ? "" : value.Name; }
        }
        public Symbols Symbols { get { return new SymbolsObject(); } }
        public DrawingViews DrawingViews { get { return new DrawingViews(); } }
        public SheetSetup SheetSetup { get { return new SheetSetup(s); } }
        public void Activate() { doc.ActiveSectionType = s.IsBackground ? SheetSectionTypeConstants.igBackgroundSection : SheetSectionTypeConstants.igWorkingSection; }
    }

    /// <summary>Embedding another file as a symbol needs drawing content the stand-in does not keep.</summary>
    public class SymbolsObject : Symbols
    {
        public object Add(int OLEUpdateOption, string SourceDoc, double x, double y, object SourceObject = null) { throw new NotSupportedException("The Solid Edge stand-in keeps no drawing content."); }
    }

    /// <summary>The drawing's links to models: the files of the document's occurrence entries.</summary>
    public class ModelLinks : IEnumerable
    {
        private readonly DraftDocument doc;
        internal ModelLinks(DraftDocument doc) { this.doc = doc; }
        public int Count { get { return doc.Data.Occurrences.Count; } }
        public ModelLink Item(object Index) { return new ModelLink(doc.Data.Occurrences[Convert.ToInt32(Index) - 1].FileName); }
        public IEnumerator GetEnumerator() { return doc.Data.Occurrences.Select(o => new ModelLink(o.FileName)).ToList().GetEnumerator(); }
    }

    public class ModelLink
    {
        internal ModelLink(string fileName) { FileName = fileName; }
        public string FileName { get; }
        public object ModelDocument { get { throw new NotSupportedException("The Solid Edge stand-in does not open linked models."); } }
        /// <summary>The stand-in draws no views: nothing to update.</summary>
        public void UpdateViews() { }
    }

    /// <summary>The stand-in keeps no drawing views.</summary>
    public class DrawingViews
    {
        public int Count { get { return 0; } }
        public DrawingView Item(object Index) { throw new ArgumentOutOfRangeException("Index"); }
    }

    public class DrawingView
    {
        public ModelLink ModelLink { get { return null; } }
        public bool IsUpToDate { get { return false; } }
    }

    public class SheetSetup
    {
        private readonly SheetData s;
        internal SheetSetup(SheetData s) { this.s = s; }
        public int SheetSizeOption { get { return s.SizeOption; } set { s.SizeOption = value; } }
        public int PaperUnits { get { return s.PaperUnits; } set { s.PaperUnits = value; } }
        public int PaperUnitsPrecision { get { return s.PaperUnitsPrecision; } set { s.PaperUnitsPrecision = value; } }
    }

    /// <summary>The stand-in keeps no parts lists.</summary>
    public class PartsLists
    {
        public int Count { get { return 0; } }
        public PartsList Item(object Index) { throw new ArgumentOutOfRangeException("Index"); }
    }

    public class PartsList { public void Update() { } }
    public enum SheetSectionTypeConstants { igWorkingSection, igBackgroundSection }
}
