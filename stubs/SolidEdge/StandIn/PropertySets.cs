// Stand-in for Solid Edge's property sets (Framework PropertySets, Properties, Property): the sets of a document
// or of a file opened through the file-properties object, kept in its DocumentFile.
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    internal interface IDataOwner
    {
        DocumentFile Data { get; }
        void SaveData();
    }

    public class PropertySetsObject : PropertySets, Properties
    {
        private readonly IDataOwner owner;
        private readonly int first;
        internal PropertySetsObject(IDataOwner owner, int first = 1) { this.owner = owner ?? (IDataOwner)this; this.first = first; }

        public int Count { get { return owner.Data.PropertySets.Count; } }
        public object Parent { get { return owner; } }

        /// <summary>Index (1-based, 0-based for the file-properties object) or set name.</summary>
        public Properties Item(object Index)
        {
            PropSetData set = Index is string
                ? owner.Data.PropertySets.FirstOrDefault(s => string.Equals(s.Name, (string)Index, StringComparison.OrdinalIgnoreCase))
                : owner.Data.PropertySets.ElementAtOrDefault(Convert.ToInt32(Index) - first);
            if (set == null) throw new COMException("No property set " + Index);
            return new PropertiesObject(owner, set, first);
        }

        [IndexerName("Sets")]
        public Properties this[object Index] { get { return Item(Index); } }

        public void Save() { owner.SaveData(); }

        // Reached when a caller takes the document's property sets for one set: it acts on "Custom".
        int Properties.Count { get { return Item("Custom").Count; } }
        Property Properties.Item(object Index) { return Item("Custom").Item(Index); }
        Property Properties.Add(object Name, object Value) { return Item("Custom").Add(Name, Value); }
        Property Properties.PropertyByID(int ID) { return Item("Custom").PropertyByID(ID); }
    }

    public class PropertiesObject : Properties
    {
        private readonly IDataOwner owner;
        private readonly PropSetData set;
        private readonly int first;
        internal PropertiesObject(IDataOwner owner, PropSetData set, int first) { this.owner = owner; this.set = set; this.first = first; }

        public int Count { get { return set.Properties.Count; } }

        /// <summary>Index (as the set's) or property name; a missing one throws, as the program does.</summary>
        public Property Item(object Index)
        {
            ValueData p = Index is string
                ? set.Properties.FirstOrDefault(v => string.Equals(v.Name, (string)Index, StringComparison.OrdinalIgnoreCase))
                : set.Properties.ElementAtOrDefault(Convert.ToInt32(Index) - first);
            if (p == null) throw new COMException("No property " + Index);
            return new PropertyObject(set, p);
        }

        [IndexerName("Props")]
        public Property this[object Index] { get { return Item(Index); } }

        public Property Add(object Name, object Value)
        {
            string name = Convert.ToString(Name);
            if (set.Properties.Any(v => string.Equals(v.Name, name, StringComparison.OrdinalIgnoreCase))) throw new COMException("Property exists: " + name);
            var p = new ValueData { Name = name, Id = set.Properties.Select(v => v.Id).DefaultIfEmpty(1).Max() + 1, Value = Value };
            set.Properties.Add(p);
            return new PropertyObject(set, p);
        }

        /// <summary>A standard property the file does not hold yet is made empty.</summary>
        public Property PropertyByID(int ID)
        {
            ValueData p = set.Properties.FirstOrDefault(v => v.Id == ID);
            if (p == null) set.Properties.Add(p = new ValueData { Name = ID.ToString(), Id = ID });
            return new PropertyObject(set, p);
        }

        public void Save() { owner.SaveData(); }
    }

    public class PropertyObject : Property
    {
        private readonly PropSetData set;
        private readonly ValueData p;
        internal PropertyObject(PropSetData set, ValueData p) { this.set = set; this.p = p; }

        public string Name { get { return p.Name; } }
        public object Value { get { return p.Value; } set { p.Value = value; } }
        public void Delete() { set.Properties.Remove(p); }
    }

    /// <summary>Stand-in for the file-properties object (ProgId "SolidEdge.FileProperties"): a file's property
    /// sets without opening the document. Its sets and properties count from 0.</summary>
    [ProgId("SolidEdge.FileProperties")]
    public class FileProperties : PropertySetsObject, IDataOwner
    {
        private string path;
        private DocumentFile data;

        public FileProperties() : base(null, 0) { }

        DocumentFile IDataOwner.Data { get { return data; } }
        void IDataOwner.SaveData() { data.Save(path); }

        public void Open(string Filename, bool ReadOnly = true)
        {
            data = DocumentFile.Load(Filename);
            path = Filename;
        }

        public void Close() { data = null; }

        /// <summary>The stand-in keeps no family of assemblies: there are no member names.</summary>
        public void GetFamilyOfAssemblyMemberNames(string Filename, int NumberOfMembers, Array MemberNames) { }
    }
}
