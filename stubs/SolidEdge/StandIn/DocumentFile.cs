// Stand-in for the contents of a Solid Edge document file: the stand-in keeps a document's property sets,
// variables, attribute sets, occurrences and coordinate systems as XML in the file itself, so what one run
// saves a later open (or the file-properties object) reads back. A file in another format opens empty.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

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
        public List<string> FamilyMembers = new List<string>();
        public List<SheetData> Sheets = new List<SheetData>();
        public string Material = "";
        public int Status;
        public int CreationLocale = CultureInfo.CurrentCulture.LCID;

        private static readonly XmlSerializer serializer = new XmlSerializer(typeof(DocumentFile));

        internal static DocumentFile Load(string path)
        {
            DocumentFile data = null;
            string local = LocalPath(path);
            if (!File.Exists(local)) throw new FileNotFoundException("File not found", path);
            try
            {
                using (var r = XmlReader.Create(local)) data = (DocumentFile)serializer.Deserialize(r);
            }
            catch (InvalidOperationException) { }
            catch (XmlException) { }
            data = data ?? new DocumentFile();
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
            using (var w = XmlWriter.Create(LocalPath(path), new XmlWriterSettings { Indent = true })) serializer.Serialize(w, this);
        }

        internal static string LocalPath(string path) { return path.Replace('\\', Path.DirectorySeparatorChar); }

        internal DocumentFile Copy()
        {
            using (var s = new MemoryStream())
            {
                serializer.Serialize(s, this);
                s.Position = 0;
                return (DocumentFile)serializer.Deserialize(s);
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
