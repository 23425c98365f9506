// Stand-in for a Solid Edge document (Framework SolidEdgeDocument), the base of the part, sheet-metal, weldment,
// assembly and draft documents: its data lives in its file (DocumentFile), written by Save, SaveAs and SaveCopyAs.
using System;
using System.Globalization;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    /// <summary>
    /// Variables, AttributeSets, Windows and similar properties build a new wrapper over the shared
    /// DocumentFile on every read, while the select set and the one window are made once per
    /// document.
    /// </summary>
    public abstract class Document : SolidEdgeDocument, IDataOwner
    {
        internal readonly SolidEdgeApplication App;
        private readonly SelectSetObject selectSet;
        private readonly WindowObject window;

        protected Document(SolidEdgeApplication app, string fullName, DocumentFile data)
        {
            App = app;
            FullName = fullName;
            Data = data;
            selectSet = new SelectSetObject(app, this);
            window = new WindowObject(app, this);
        }

        public DocumentFile Data { get; private set; }
        void IDataOwner.SaveData() { Save(); }

        public Application Application { get { return App; } }
        public string FullName { get; private set; }
        public string Name { get { return FullName.Substring(Math.Max(FullName.LastIndexOf('\\'), FullName.LastIndexOf('/')) + 1); } }
        public string Path { get { return FullName.Substring(0, Math.Max(0, Math.Max(FullName.LastIndexOf('\\'), FullName.LastIndexOf('/')))); } }
        public bool ReadOnly { get; internal set; }
        public DocumentStatus Status { get { return (DocumentStatus)Data.Status; } set { Data.Status = (int)value; } }
        public bool InPlaceActivated { get { return false; } }
        public string CreatedVersion { get { return Data.CreatedVersion; } }
        public string LastSavedVersion { get { return Data.LastSavedVersion; } }
        public int UndoSteps { get; set; }
        public object Properties { get { return new PropertySetsObject(this); } }
        public object SummaryInfo { get { return new SummaryInfoObject(Data); } }
        public object Variables { get { return new VariablesObject(this); } }
        public object AttributeSets { get { return new AttributeSetsObject(this, ""); } }
        public HighlightSets HighlightSets { get { return new HighlightSetsObject(); } }
        public object DocumentEvents { get { return this; } }
        public UnitsOfMeasure UnitsOfMeasure { get { return new UnitsOfMeasureObject(); } }
        public SelectSet SelectSet { get { return selectSet; } }
        public Windows Windows { get { return new WindowsObject(App, window); } }

        public void Save()
        {
            if (Path.Length == 0) throw new InvalidOperationException("The document has no file yet: use SaveAs.");
            Data.Save(FullName);
        }

        /// <summary>Writes the document to a new file, which it then is.</summary>
        public void SaveAs(string NewName, object a1 = null, object a2 = null, object a3 = null, object a4 = null, object a5 = null, object a6 = null, object a7 = null, object a8 = null)
        {
            FullName = System.IO.Path.GetFullPath(DocumentFile.LocalPath(NewName));
            ReadOnly = false;
            Data.Save(FullName);
        }

        public void SaveCopyAs(string NewName) { Data.Copy().Save(NewName); }

        public void Close(object SaveChanges = null)
        {
            if (SaveChanges is bool && (bool)SaveChanges) Save();
            App.DocumentsObject.Remove(this);
        }

        public void Activate() { App.DocumentsObject.Activate(this); }

        /// <summary>Locked tells whether write access was obtained: it is, unless the file is read-only.</summary>
        public void SeekWriteAccess(out bool Locked) { Locked = !ReadOnly; }
    }

    public class SummaryInfoObject : SummaryInfo
    {
        private readonly DocumentFile data;
        internal SummaryInfoObject(DocumentFile data) { this.data = data; }
        public int CreationLocale { get { return data.CreationLocale; } }
    }

    public class HighlightSetsObject : HighlightSets { }

    /// <summary>Lengths in meters; FormatUnit and ParseUnit work in the document's length unit, millimeters.</summary>
    public class UnitsOfMeasureObject : UnitsOfMeasure
    {
        public int Count { get { return 1; } }
        public UnitOfMeasure Item(object Index) { return new UnitOfMeasureObject(); }
        /// <summary>
        /// FormatUnit and ParseUnit ignore UnitType and always use millimeters in this stub, unlike
        /// Solid Edge, which follows the unit type and the document's unit settings; ParseUnit
        /// accepts only an "mm" or "m" suffix or none, so "25 mm" gives 0.025.
        /// </summary>
        public object FormatUnit(int UnitType, double Value) { return (Value * 1000).ToString(CultureInfo.CurrentCulture) + " mm"; }
        public object ParseUnit(int UnitType, string Value)
        {
            string s = Value.Trim();
            double factor = 0.001;
            if (s.EndsWith("mm")) s = s.Substring(0, s.Length - 2);
            else if (s.EndsWith("m")) { s = s.Substring(0, s.Length - 1); factor = 1; }
            return double.Parse(s.Trim(), CultureInfo.CurrentCulture) * factor;
        }
    }

    public class UnitOfMeasureObject : UnitOfMeasure
    {
        public UnitTypeConstants Type { get { return UnitTypeConstants.igUnitLength; } }
        public int Units { get; set; }
    }
}
