// Stand-in for Solid Edge's attribute sets (Framework AttributeSets, AttributeSet, Attribute) of a document or
// of one of its objects, kept in the document's DocumentFile under the object's key.
using System;
using System.Linq;
using System.Runtime.InteropServices;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    /// <summary>
    /// Each collection filters the document's single list of sets by owner key on every access, so
    /// objects from Item and Add edit that list directly, and set names are unique per owner.
    /// </summary>
    public class AttributeSetsObject : AttributeSets
    {
        private readonly Document doc;
        private readonly string owner;
        internal AttributeSetsObject(Document doc, string owner) { this.doc = doc; this.owner = owner; }

        private System.Collections.Generic.List<AttributeSetData> Sets { get { return doc.Data.AttributeSets.Where(s => s.Owner == owner).ToList(); } }

        public int Count { get { return Sets.Count; } }

        public AttributeSet Item(object Index)
        {
            AttributeSetData set = Index is string ? Sets.FirstOrDefault(s => s.Name == (string)Index) : Sets.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            if (set == null) throw new COMException("No attribute set " + Index);
            return new AttributeSetObject(set);
        }

        public AttributeSet Add(string Name)
        {
            if (Sets.Any(s => s.Name == Name)) throw new COMException("Attribute set exists: " + Name);
            var set = new AttributeSetData { Owner = owner, Name = Name };
            doc.Data.AttributeSets.Add(set);
            return new AttributeSetObject(set);
        }

        internal bool Contains(string Name) { return Sets.Any(s => s.Name == Name); }

        public void Remove(string Name) { doc.Data.AttributeSets.RemoveAll(s => s.Owner == owner && s.Name == Name); }
    }

    public class AttributeSetObject : AttributeSet
    {
        private readonly AttributeSetData set;
        internal AttributeSetObject(AttributeSetData set) { this.set = set; }

        public string SetName { get { return set.Name; } }
        public int Count { get { return set.Attributes.Count; } }

        public Framework.Interop.Attribute Item(object Index)
        {
            ValueData a = Index is string ? set.Attributes.FirstOrDefault(v => v.Name == (string)Index) : set.Attributes.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            if (a == null) throw new COMException("No attribute " + Index);
            return new AttributeObject(a);
        }

        public Framework.Interop.Attribute Add(string Name, AttributeTypeConstants Type)
        {
            if (set.Attributes.Any(v => v.Name == Name)) throw new COMException("Attribute exists: " + Name);
            var a = new ValueData { Name = Name, Id = (int)Type };
            set.Attributes.Add(a);
            return new AttributeObject(a);
        }

        public void Remove(string Name) { set.Attributes.RemoveAll(v => v.Name == Name); }
    }

    /// <summary>The attribute's type is kept in its Id.</summary>
    public class AttributeObject : Framework.Interop.Attribute
    {
        private readonly ValueData a;
        internal AttributeObject(ValueData a) { this.a = a; }
        public string Name { get { return a.Name; } }
        public AttributeTypeConstants Type { get { return (AttributeTypeConstants)a.Id; } }
        public object Value { get { return a.Value; } set { a.Value = value; } }
    }
}
