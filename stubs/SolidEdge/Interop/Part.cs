// Stand-in for Solid Edge's Part type library (SolidEdge.Part.Interop): part, sheet-metal and weldment
// documents, their coordinate systems (kept in the document file) and family members, and the model objects
// the project names (the stand-in keeps no geometry, so there are none).
using System;
using System.Collections;
using System.Linq;
using SolidEdge.Framework.Interop;
using SolidEdge.StandIn;

namespace SolidEdge.Part.Interop
{
    /// <summary>
    /// Coordinate systems and family members are live views over lists in the document's data, so
    /// their changes persist only when that data is saved, while the model, feature and thread
    /// collections stay empty.
    /// </summary>
    public class PartDocument : ModelDocument
    {
        internal PartDocument(SolidEdgeApplication app, string fullName, DocumentFile data) : base(app, fullName, data) { }
        public DocumentTypeConstants Type { get { return DocumentTypeConstants.igPartDocument; } }
    }

    public class SheetMetalDocument : ModelDocument
    {
        internal SheetMetalDocument(SolidEdgeApplication app, string fullName, DocumentFile data) : base(app, fullName, data) { }
        public DocumentTypeConstants Type { get { return DocumentTypeConstants.igSheetMetalDocument; } }
    }

    public class WeldmentDocument : ModelDocument
    {
        internal WeldmentDocument(SolidEdgeApplication app, string fullName, DocumentFile data) : base(app, fullName, data) { }
        public DocumentTypeConstants Type { get { return DocumentTypeConstants.igWeldmentDocument; } }
        public Models WeldmentModels { get { return new Models(); } }
    }

    public class CoordinateSystems : IEnumerable
    {
        private readonly Document doc;
        internal CoordinateSystems(Document doc) { this.doc = doc; }

        public int Count { get { return doc.Data.CoordinateSystems.Count; } }

        public CoordinateSystem Item(object Index)
        {
            CoordinateSystemData cs = Index is string ? doc.Data.CoordinateSystems.FirstOrDefault(c => c.Name == (string)Index) : doc.Data.CoordinateSystems.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            if (cs == null) throw new ArgumentOutOfRangeException("Index");
            return new CoordinateSystem(doc, cs);
        }

        /// <summary>Origin and rotations as given; the new system is named after its position.</summary>
        public object Add(double X, double Y, double Z, double RX, double RY, double RZ)
        {
            var cs = new CoordinateSystemData { Name = "Coordinate System " + (Count + 1), Origin = new[] { X, Y, Z, RX, RY, RZ } };
            doc.Data.CoordinateSystems.Add(cs);
            return new CoordinateSystem(doc, cs);
        }

        public IEnumerator GetEnumerator() { return doc.Data.CoordinateSystems.Select(c => new CoordinateSystem(doc, c)).ToList().GetEnumerator(); }
    }

    public class CoordinateSystem
    {
        private readonly Document doc;
        private readonly CoordinateSystemData cs;
        internal CoordinateSystem(Document doc, CoordinateSystemData cs) { this.doc = doc; this.cs = cs; }
        public string Name { get { return cs.Name; } set { cs.Name = value; } }
        public string EdgebarName { get { return cs.Name; } }
        public bool Visible { get { return cs.Visible; } set { cs.Visible = value; } }
        public void SetOrientation(double X, double Y, double Z, double RX, double RY, double RZ) { cs.Origin = new[] { X, Y, Z, RX, RY, RZ }; }
        public void Delete() { doc.Data.CoordinateSystems.Remove(cs); }
    }

    /// <summary>A family of parts: the members, with their values of the family's variables, are kept in the document file.</summary>
    public class FamilyMembers
    {
        private readonly Document doc;
        internal FamilyMembers(Document doc) { this.doc = doc; }
        public int Count { get { return doc.Data.FamilyMembers.Count; } }

        public FamilyMember Item(object Index)
        {
            FamilyMemberData m = Index is string ? doc.Data.FamilyMembers.FirstOrDefault(n => n.Name == (string)Index) : doc.Data.FamilyMembers.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            if (m == null) throw new ArgumentOutOfRangeException("Index");
            return new FamilyMember(doc, m);
        }

        public FamilyMember Add(string Name)
        {
            var m = new FamilyMemberData { Name = Name };
            doc.Data.FamilyMembers.Add(m);
            return new FamilyMember(doc, m);
        }
    }

    /// <summary>
    /// A member gives the document's variables its own values when applied; it is up to date
    /// (seStatusUpToDate, 2) once its document exists, else not created (seStatusNotCreated, 1).
    /// </summary>
    public class FamilyMember
    {
        private readonly Document doc;
        private readonly FamilyMemberData m;
        internal FamilyMember(Document doc, FamilyMemberData m) { this.doc = doc; this.m = m; }
        public string Name { get { return m.Name; } }
        public string DocumentName { get { return doc.FullName.Replace(doc.Name, System.IO.Path.GetFileNameWithoutExtension(doc.Name) + "_" + Name + System.IO.Path.GetExtension(doc.Name)); } }
        public int Status { get { return System.IO.File.Exists(DocumentFile.LocalPath(DocumentName)) ? 2 : 1; } }
        public int VariableCount { get { return m.Variables.Count; } }
        public object get_Variable(int Index) { return ((VariablesObject)doc.Variables).Item(m.Variables[Index - 1].Name); }
        public object get_Value(int Index) { return m.Variables[Index - 1].Value; }
        public void Apply() { foreach (VariableData v in m.Variables) ((VariableObject)((VariablesObject)doc.Variables).Item(v.Name)).Value = v.Value; }
        public void Delete() { doc.Data.FamilyMembers.Remove(m); }
    }

    /// <summary>The stand-in keeps no geometry: there are no models, and none can be added.</summary>
    public class Models
    {
        /// <summary>
        /// Count is always 0 and Item always throws ArgumentOutOfRangeException in this stub,
        /// whereas in Solid Edge a part with features has a model.
        /// </summary>
        public int Count { get { return 0; } }
        public Model Item(object Index) { throw new ArgumentOutOfRangeException("Index"); }
        /// <summary>
        /// AddCopiedPart always throws NotSupportedException in this stub, unlike Solid Edge, which
        /// inserts the named part into the model.
        /// </summary>
        public object AddCopiedPart(string FileName, object a1 = null, object a2 = null, object a3 = null, object a4 = null, object a5 = null, object a6 = null, object a7 = null) { throw new NotSupportedException("The Solid Edge stand-in keeps no geometry."); }
        public void AddAssemblyWeldmentByFile(string FileName, AssemblyWeldmentOccurrencesOptionsConstants Option, object a1, object a2, object a3, ref object Result1, ref object Result2) { throw new NotSupportedException("The Solid Edge stand-in keeps no geometry."); }
    }

    public class Model
    {
        public Features Features { get { return new Features(); } }
        public Threads Threads { get { return new Threads(); } }
        public Features ExtrudedProtrusions { get { return new Features(); } }
        /// <summary>
        /// Body is always null in this stub, unlike Solid Edge, where a model returns its body.
        /// </summary>
        public SolidEdge.Geometry.Interop.Body Body { get { return null; } }
        /// <summary>
        /// Both methods have empty bodies in this stub, so every ref argument, Status included,
        /// comes back as the caller passed it, while Solid Edge computes volume, area, mass and the
        /// other properties.
        /// </summary>
        public void ComputePhysicalProperties(double Density, double Accuracy, double a1, ref double Volume, ref double Area, ref double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume,
            ref Array GlobalMomentsOfInertia, ref Array PrincipalMomentsOfInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status) { }
        public void GetPhysicalProperties(ref int Status, ref double Volume, ref double Area, ref double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume,
            ref Array GlobalMomentsOfInertia, ref Array PrincipalMomentsOfInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, ref double RelativeAccuracyAchieved) { }
    }

    public class Features : EmptyCollection { }

    public class Threads
    {
        public int Count { get { return 0; } }
        public Thread Item(object Index) { throw new ArgumentOutOfRangeException("Index"); }
    }

    public enum AssemblyWeldmentOccurrencesOptionsConstants { igAlignToOrigin }
    public class Thread { public string Name { get { return ""; } } public HoleData HoleData { get { return null; } } }
    public class HoleData { public string ThreadDescription { get; set; } public string ThreadDataByDescription { get; set; } }
    public class Profile { }
    public class Sketch3D { }
    public enum PhysicalPropertiesStatusConstants { igPhysicalPropertiesStatusUserDefinedValues = 1 }
}
