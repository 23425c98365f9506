// Stand-in for Solid Edge's Assembly type library (SolidEdge.Assembly.Interop): assembly documents and their
// occurrences (kept in the document file: file name, name, visibility, face style), and the relation and
// family objects the project names. The stand-in keeps no geometry: no relations, no tubes, no mass.
using System;
using System.Collections;
using System.Linq;
using System.Runtime.InteropServices;
using SolidEdge.Framework.Interop;
using SolidEdge.StandIn;

namespace SolidEdge.Assembly.Interop
{
    public class AssemblyDocument : ModelDocument
    {
        internal AssemblyDocument(SolidEdgeApplication app, string fullName, DocumentFile data) : base(app, fullName, data) { }
        public DocumentTypeConstants Type { get { return DocumentTypeConstants.igAssemblyDocument; } }

        public Occurrences Occurrences { get { return new Occurrences(this); } }
        public RefPlanesObject AsmRefPlanes { get { return RefPlanes; } }
        public AssemblyFamilyMembers AssemblyFamilyMembers { get { return new AssemblyFamilyMembers(); } }
        public object AssemblyRecomputeEvents { get { return this; } }
        public Relations3d Relations3d { get { return new Relations3d(); } }
        public PhysicalProperties PhysicalProperties { get { return new PhysicalProperties(); } }

        /// <summary>A reference to an object as seen through an occurrence.</summary>
        public Reference CreateReference(Occurrence Occurrence, object Entity) { return new ReferenceObject(Entity, Occurrence); }

        /// <summary>An assembly opened on its own is its own container, placed without transformation.</summary>
        public void GetContainerDocumentAndMatrixOfIPADoc(ref object ContainerDocument, ref Array Matrix)
        {
            ContainerDocument = this;
            for (int i = 0; i < 16; i++) Matrix.SetValue(i % 5 == 0 ? 1.0 : 0.0, i);
        }

        public void SeekWriteAccess(ref bool Locked) { Locked = !ReadOnly; }
        public void SeekWriteAccess(bool Locked) { } // as late binding calls it, the flag by value

        public void TransferOccurrences(ref Array Occurrences, object TargetAssembly) { throw new NotSupportedException("The Solid Edge stand-in does not restructure assemblies."); }

        /// <summary>Nothing to recompute: the stand-in keeps no geometry.</summary>
        public void UpdateAll() { }
        public void UpdateDocument() { }
        public void UpdatePathfinder(AssemblyPathfinderUpdateConstants Option) { }
    }

    public class Occurrences : IEnumerable
    {
        private readonly AssemblyDocument doc;
        internal Occurrences(AssemblyDocument doc) { this.doc = doc; }

        public object Parent { get { return doc; } }
        public int Count { get { return doc.Data.Occurrences.Count; } }

        public Occurrence Item(object Index)
        {
            OccurrenceData o = Index is string ? doc.Data.Occurrences.FirstOrDefault(x => x.Name == (string)Index) : doc.Data.Occurrences.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            if (o == null) throw new ArgumentOutOfRangeException("Index");
            return new Occurrence(doc, o);
        }

        /// <summary>Places the file; the occurrence is named after it with a running number ("bolt.par:1").</summary>
        public Occurrence AddByFilename(string OccurrenceFileName, object Matrix = null)
        {
            string name = OccurrenceFileName.Substring(Math.Max(OccurrenceFileName.LastIndexOf('\\'), OccurrenceFileName.LastIndexOf('/')) + 1);
            int n = 1;
            while (doc.Data.Occurrences.Any(x => x.Name == name + ":" + n)) n++;
            var o = new OccurrenceData { Name = name + ":" + n, FileName = OccurrenceFileName, Matrix = Matrix as double[] };
            doc.Data.Occurrences.Add(o);
            return new Occurrence(doc, o);
        }

        /// <summary>Places the file at the given origin and rotations.</summary>
        public Occurrence AddWithTransform(string OccurrenceFileName, double X, double Y, double Z, double RX, double RY, double RZ)
        {
            return AddByFilename(OccurrenceFileName, new[] { X, Y, Z, RX, RY, RZ });
        }

        public IEnumerator GetEnumerator() { return doc.Data.Occurrences.Select(o => new Occurrence(doc, o)).ToList().GetEnumerator(); }
    }

    public class Occurrence
    {
        private readonly AssemblyDocument doc;
        private readonly OccurrenceData o;
        internal Occurrence(AssemblyDocument doc, OccurrenceData o) { this.doc = doc; this.o = o; }

        public string Name { get { return o.Name; } set { o.Name = value; } }
        public string OccurrenceFileName { get { return o.FileName; } }
        public bool Visible { get { return o.Visible; } set { o.Visible = value; } }
        public bool Locatable { get { return o.Locatable; } set { o.Locatable = value; } }
        public FaceStyle FaceStyle { get { return new FaceStyleObject(o.FaceStyle); } set { o.FaceStyle = value == null ? "" : value.StyleName; } }
        public int Type { get { return -1020639365; } } // the occurrence type code, a number as late binding reads it
        public int Index { get { return doc.Data.Occurrences.IndexOf(o) + 1; } }
        public bool Subassembly { get { return o.FileName.EndsWith(".asm", StringComparison.OrdinalIgnoreCase); } }
        public bool UseSimplified { get; set; }
        public bool Activate { get; set; } = true;
        public object Parent { get { return new Occurrences(doc); } }
        public AssemblyDocument TopLevelDocument { get { return doc; } }
        public object AttributeSets { get { return new AttributeSetsObject(doc, "occurrence:" + o.Name); } }
        public EmptyCollection SubOccurrences { get { return new EmptyCollection(); } }
        public Relations3d Relations3d { get { return new Relations3d(); } }

        /// <summary>The placed file's document, read from disk (not added to the open documents).</summary>
        public object OccurrenceDocument { get { return doc.App.DocumentsObject.Load(o.FileName); } }

        public void Delete() { doc.Data.Occurrences.Remove(o); }
        public void Replace(string NewOccurrenceFileName, bool ReplaceAll)
        {
            foreach (OccurrenceData x in ReplaceAll ? doc.Data.Occurrences.Where(x => x.FileName == o.FileName).ToList() : new[] { o }.ToList()) x.FileName = NewOccurrenceFileName;
        }

        public void Select(bool Select) { if (Select) doc.SelectSet.Add(this); }
        public Tube GetTube() { return null; }
        public void GetReferenceKey(ref Array ReferenceKey, ref object BodyKey) { throw new NotSupportedException("The Solid Edge stand-in keeps no geometry."); }
    }

    /// <summary>The stand-in keeps no family of assemblies.</summary>
    public class AssemblyFamilyMembers
    {
        public int Count { get { return 0; } }
        public AssemblyFamilyMember Item(object Index) { throw new ArgumentOutOfRangeException("Index"); }
        public void ActivateMember(string MemberName) { throw new ArgumentException("No member " + MemberName); }
    }

    public class AssemblyFamilyMember { public string MemberName { get { return ""; } } }

    /// <summary>Relations need geometry: the stand-in keeps none, and grounding an occurrence records nothing.</summary>
    public class Relations3d : EmptyCollection
    {
        public object AddGround(Occurrence Occurrence) { throw new NotSupportedException("The Solid Edge stand-in keeps no relations."); }
    }
    public class GroundRelation3d { }
    public class Tube { public object Parent { get { return null; } } }
    public class CoordinateSystems : SolidEdge.Part.Interop.CoordinateSystems { internal CoordinateSystems(Document doc) : base(doc) { } }
    public enum AssemblyPathfinderUpdateConstants { }

    /// <summary>Mass properties need geometry: the stand-in reports them as not computed, and never up to date.</summary>
    public class PhysicalProperties
    {
        public bool IsUpToDate { get { return false; } }
        public void Update() { }

        public void GetAssemblyPhysicalProperties(ref double Mass, ref double Volume, ref double Area, ref Array CenterOfGravity, ref Array GlobalMomentsOfInertia,
            ref Array PrincipalAxes, ref Array PrincipalMomentsOfInertia, ref Array RadiiOfGyration, ref Array Values1, ref Array Values2, ref Array Values3,
            ref bool IsWeldment, ref bool IsComputed) { IsComputed = false; }
    }

    public class ReferenceObject : Reference
    {
        internal ReferenceObject(object obj, object parent) { Object = obj; ImmediateParent = parent; }
        public object Object { get; }
        public object ImmediateParent { get; }
        public string Style { get; set; }
    }
}
