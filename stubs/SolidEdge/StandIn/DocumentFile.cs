// Stand-in for the contents of a Solid Edge document file: the stand-in keeps a document's property sets,
// variables, attribute sets, occurrences, coordinate systems and family members as XML in one named stream of
// the file's compound storage, beside the file's other streams (such as the parts data), so what one run saves
// a later open (or the file-properties object) reads back. A file without that stream opens empty.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using OpenMcdf;

namespace SolidEdge.StandIn
{
    public class DocumentFile
    {
        internal static readonly string[] StandardSets = { "SummaryInformation", "DocumentSummaryInformation", "ExtendedSummaryInformation", "ProjectInformation", "MechanicalModeling", "Custom" };

        public string CreatedVersion = Install.Version;
        public string LastSavedVersion = "";
        public List<PropSetData> PropertySets = new List<PropSetData>();
        public List<VariableData> Variables = new List<VariableData>();
        public List<AttributeSetData> AttributeSets = new List<AttributeSetData>();
        public List<OccurrenceData> Occurrences = new List<OccurrenceData>();
        public List<CoordinateSystemData> CoordinateSystems = new List<CoordinateSystemData>();
        public List<FamilyMemberData> FamilyMembers = new List<FamilyMemberData>();
        public List<SheetData> Sheets = new List<SheetData>();
        public string Material = "";
        public int Status;
        public int CreationLocale = CultureInfo.CurrentCulture.LCID;

        private const string StreamName = "StandInDocument";
        private static readonly XmlSerializer serializer = new XmlSerializer(typeof(DocumentFile));

        /// <summary>The file the document was read from; saving it elsewhere copies that file's other streams along.</summary>
        [XmlIgnore] public string Source;

        internal static DocumentFile Load(string path)
        {
            DocumentFile data = null;
            string local = LocalPath(path);
            if (!File.Exists(local)) throw new FileNotFoundException("File not found", path);
            // Any read failure, including a file that is not compound storage at all, is swallowed
            // and the document opens empty, whereas Solid Edge refuses to open a file it cannot
            // read.
            try
            {
                using (var root = RootStorage.OpenRead(local))
                    if (root.ContainsEntry(StreamName))
                        using (var s = root.OpenStream(StreamName)) data = (DocumentFile)serializer.Deserialize(s);
            }
            catch (Exception) { }
            data = data ?? new DocumentFile();
            data.Source = local;
            foreach (string name in StandardSets)
                if (!data.PropertySets.Exists(s => s.Name == name)) data.PropertySets.Add(new PropSetData { Name = name });
            return data;
        }

        internal static DocumentFile New()
        {
            var data = new DocumentFile();
            foreach (string name in StandardSets) data.PropertySets.Add(new PropSetData { Name = name });
            return data;
        }

        internal void Save(string path)
        {
            LastSavedVersion = Install.Version;
            string local = LocalPath(path);
            if (Source != null && File.Exists(Source) && Path.GetFullPath(Source) != Path.GetFullPath(local)) File.Copy(Source, local, true);
            byte[] xml;
            using (var m = new MemoryStream())
            {
                serializer.Serialize(m, this);
                xml = m.ToArray();
            }
            RootStorage root;
            try { root = RootStorage.Open(local, FileMode.Open); }
            catch (Exception) { root = RootStorage.Create(local); }
            using (root)
            {
                if (root.ContainsEntry(StreamName)) root.Delete(StreamName);
                using (var s = root.CreateStream(StreamName)) s.Write(xml, 0, xml.Length);
            }
            Source = local;
        }

        internal static string LocalPath(string path) { return path.Replace('\\', Path.DirectorySeparatorChar); }

        internal DocumentFile Copy()
        {
            using (var s = new MemoryStream())
            {
                serializer.Serialize(s, this);
                s.Position = 0;
                var copy = (DocumentFile)serializer.Deserialize(s);
                copy.Source = Source;
                return copy;
            }
        }
    }

    public class PropSetData
    {
        [XmlAttribute] public string Name;
        public List<ValueData> Properties = new List<ValueData>();
    }

    /// <summary>A named value kept with its type, so it reads back as the same kind of value.</summary>
    public class ValueData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public int Id;
        [XmlAttribute] public string Kind = "String";
        [XmlText] public string Text = "";

        [XmlIgnore]
        public object Value
        {
            get
            {
                switch (Kind)
                {
                    case "Int32": return int.Parse(Text, CultureInfo.InvariantCulture);
                    case "Double": return double.Parse(Text, CultureInfo.InvariantCulture);
                    case "Boolean": return bool.Parse(Text);
                    // Text was written in the invariant culture's general format, so a DateTime
                    // reads back only to the whole second and with Kind Unspecified, whereas an
                    // OLE property set, as Solid Edge files use, keeps a FILETIME to 100 ns.
                    case "DateTime": return DateTime.Parse(Text, CultureInfo.InvariantCulture);
                    default: return Text;
                }
            }
            set
            {
                Kind = value == null ? "String" : value.GetType().Name;
                if (Kind != "Int32" && Kind != "Double" && Kind != "Boolean" && Kind != "DateTime") Kind = "String";
                Text = Convert.ToString(value, CultureInfo.InvariantCulture) ?? "";
            }
        }
    }

    public class VariableData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public string Formula = "";
        [XmlAttribute] public double Value;
        [XmlAttribute] public string ExposeName = "";
        [XmlAttribute] public int UnitsType;
        [XmlAttribute] public bool IsDimension;
    }

    /// <summary>An attribute set of the document (Owner "") or of one of its objects (Owner names it).</summary>
    public class AttributeSetData
    {
        [XmlAttribute] public string Owner = "";
        [XmlAttribute] public string Name;
        public List<ValueData> Attributes = new List<ValueData>();
    }

    /// <summary>A member of a family of parts and its value of each family variable.</summary>
    public class FamilyMemberData
    {
        [XmlAttribute] public string Name;
        public List<VariableData> Variables = new List<VariableData>();
    }

    public class OccurrenceData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public string FileName;
        [XmlAttribute] public bool Visible = true;
        [XmlAttribute] public bool Locatable = true;
        [XmlAttribute] public string FaceStyle = "";
        public double[] Matrix;
    }

    public class SheetData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public bool IsBackground;
        [XmlAttribute] public string Background = "";
        [XmlAttribute] public int SizeOption;
        [XmlAttribute] public int PaperUnits;
        [XmlAttribute] public int PaperUnitsPrecision;
    }

    public class CoordinateSystemData
    {
        [XmlAttribute] public string Name;
        [XmlAttribute] public bool Visible = true;
        public double[] Origin = new double[6];
    }
}
