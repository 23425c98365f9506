// Stand-in for what Solid Edge's part, sheet-metal, weldment and assembly documents share: reference planes,
// coordinate systems, family members and face styles. The stand-in keeps no geometry: its models, features,
// sketches and simplified models are empty, and physical properties are never computed.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public abstract class ModelDocument : Document
    {
        protected ModelDocument(SolidEdgeApplication app, string fullName, DocumentFile data) : base(app, fullName, data) { }

        public RefPlanesObject RefPlanes { get { return new RefPlanesObject(this); } }
        public SolidEdge.Part.Interop.CoordinateSystems CoordinateSystems { get { return new SolidEdge.Part.Interop.CoordinateSystems(this); } }
        public SolidEdge.Part.Interop.FamilyMembers FamilyMembers { get { return new SolidEdge.Part.Interop.FamilyMembers(this); } }
        public SolidEdge.Part.Interop.Models Models { get { return new SolidEdge.Part.Interop.Models(); } }
        public EmptyCollection Sketches { get { return new EmptyCollection(); } }
        public SolidEdge.Part.Interop.Models SimplifiedModels { get { return new SolidEdge.Part.Interop.Models(); } }
        public FaceStyles FaceStyles { get { return new FaceStylesObject(); } }
        public ModelingModeConstants ModelingMode { get; set; }
        public SolidEdge.Part.Interop.PhysicalPropertiesStatusConstants PhysicalPropertiesStatus { get { return default(SolidEdge.Part.Interop.PhysicalPropertiesStatusConstants); } }
        public int CapturedRelationshipCount { get { return 0; } }
        public ConstructionsObject Constructions { get { return new ConstructionsObject(); } }
    }

    /// <summary>A collection of objects the stand-in never holds (it keeps no geometry).</summary>
    public class EmptyCollection : IEnumerable
    {
        public int Count { get { return 0; } }
        public object Item(object Index) { throw new ArgumentOutOfRangeException("Index"); }
        public IEnumerator GetEnumerator() { return new object[0].GetEnumerator(); }
    }

    public class ConstructionsObject
    {
        public CopyConstructionsObject CopyConstructions { get { return new CopyConstructionsObject(); } }
    }

    /// <summary>Copying another file's bodies in needs geometry, which the stand-in does not keep.</summary>
    public class CopyConstructionsObject
    {
        public object Add(string FileName, object a1 = null, object a2 = null, object a3 = null, object a4 = null, object a5 = null, object a6 = null, object a7 = null,
            object a8 = null, object a9 = null, object a10 = null, object a11 = null, object a12 = null, object a13 = null)
        {
            throw new NotSupportedException("The Solid Edge stand-in keeps no geometry.");
        }
    }

    public class RefPlanesObject
    {
        private readonly Document doc;
        internal RefPlanesObject(Document doc) { this.doc = doc; }
        public int Count { get { return 3; } }
        public RefPlaneObject Item(object Index) { int i = Convert.ToInt32(Index); if (i < 1 || i > 3) throw new ArgumentOutOfRangeException("Index"); return new RefPlaneObject(doc, i); }
    }

    /// <summary>A base reference plane; its attribute sets live in the document.</summary>
    public class RefPlaneObject
    {
        private readonly Document doc;
        private readonly int index;
        internal RefPlaneObject(Document doc, int index) { this.doc = doc; this.index = index; }
        public AttributeSets AttributeSets { get { return new AttributeSetsObject(doc, "RefPlane" + index); } }
        public bool Visible { get; set; }
    }

    public class FaceStylesObject : FaceStyles
    {
        public int Count { get { return 0; } }
        public FaceStyle Item(object Index) { throw new ArgumentOutOfRangeException("Index"); }
    }

    /// <summary>A face style by name (an occurrence's style is kept as its name).</summary>
    public class FaceStyleObject : FaceStyle
    {
        internal FaceStyleObject(string name) { StyleName = name; }
        public string StyleName { get; }
        public int StyleID { get { return 0; } }
    }
}
