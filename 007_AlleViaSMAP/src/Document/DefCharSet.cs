/*
 * Loads the default characteristics once from the XML file beside the program assembly into a
 * MerkSet, then turns its rows into property definitions. Every lookup goes through the merk
 * property, so the first call from any method triggers the load. MerkSet holds two tables: prp,
 * with one row per characteristic, and name, with one row per characteristic and language.
 * GetProp(prpRow) joins them on id_prop when it builds an SMAPPropDef.
 */
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    /// <summary>
    /// The default characteristics offered when parts are described: read from DefChars.xml next to
    /// the program. Each has an ID, a code, a shortcut for name patterns ("%shortcut%") and a name
    /// per language.
    /// </summary>
    public static class DefCharSet
    {
        public const string FILE_NAME = "DefChars.xml";
        /// <summary>
        /// Cached set, null until merk is first read and never replaced after that.
        /// </summary>
        private static MerkSet m_merk;

        public static MerkSet merk
        {
            get
            {
                if (m_merk == null)
                {
                    // The set is stored before the file is checked. If the file is missing, the
                    // empty set is cached and later calls never look for the file again.
                    m_merk = new MerkSet();
                    // The file is looked for in the folder of the assembly that holds DefCharSet,
                    // not in the working directory.
                    string path = FileServer.BuildPath(Directory.GetParent(typeof(DefCharSet).Assembly.Location).FullName, FILE_NAME);
                    // With IgnoreSchema, any inline schema in the file is skipped and only data
                    // that fits the columns MerkSet declares is loaded.
                    if (FileServer.FileExists(path))
                        m_merk.ReadXml(path, XmlReadMode.IgnoreSchema);
                }
                return m_merk;
            }
        }

        public static PropsDict GetAllDefChars()
        {
            PropsDict pd = new PropsDict();
            // Each prp row gives one new definition keyed by its id_prop, so changes to the
            // returned PropsDict do not reach the cached set.
            foreach (MerkSet.prpRow r in merk.prp)
                pd.Add(GetProp(r));
            return pd;
        }

        /// <summary>The characteristic of that code, null when there is none.</summary>
        public static I_SMAPProperty GetProp(string code)
        {
            // This is a linear scan: when several rows share the code, the first in table order
            // wins.
            MerkSet.prpRow r = merk.prp.Cast<MerkSet.prpRow>().FirstOrDefault(p => p.code == code);
            return r == null ? null : GetProp(r);
        }

        /// <summary>The ID of the characteristic of that name in that language, -1 when there is none.</summary>
        public static int GetPropID(string name, Language lang)
        {
            // The language and the name must both match, and the name comparison is ordinal and
            // case-sensitive.
            MerkSet.nameRow r = merk.name.Cast<MerkSet.nameRow>().FirstOrDefault(n => n.id_lang == (int)lang && n.name == name);
            return r == null ? -1 : r.id_prop;
        }

        /// <summary>Drops the "%shortcut%" keys left in a name pattern.</summary>
        public static string RemoveShortcuts(string s)
        {
            // Each match runs from one percent sign to the next, so "Bolt %d%x%l%" becomes "Bolt
            // x": "%d%" and "%l%" go and the x between them stays. An unpaired percent sign, as in
            // "a%b", is kept.
            return Regex.Replace(s, "%[^%]*%", "");
        }

        private static SMAPPropDef GetProp(MerkSet.prpRow r)
        {
            SMAPPropDef p = new SMAPPropDef();
            p.ID = r.id_prop;
            p.GUIDProp = r.guid;
            p.SmapType = (PROP_CLASS)r.smap_type;
            p.UnitClass = (UNIT_CLASS)r.unitclass;
            p.Unit = (UNIT)r.unit;
            // The names are found with a DataTable filter on id_prop, and each row adds one
            // language name. A characteristic with no name rows gets none.
            foreach (MerkSet.nameRow n in merk.name.Select("id_prop = " + r.id_prop))
                p.AddLangName(n.name, (Language)n.id_lang);
            return p;
        }
    }

    public class MerkSet : DataSet
    {
        public readonly prpDataTable prp = new prpDataTable();
        public readonly nameDataTable name = new nameDataTable();

        public MerkSet()
        {
            DataSetName = "MerkSet";
            // Both tables are added here so that ReadXml can match the file's prp and name
            // elements to them by table name.
            Tables.AddRange(new DataTable[] { prp, name });
        }

        public class prpDataTable : AlleVia.Common.Streams.Datasets.TypedTable<prpRow>
        {
            /// <summary>
            /// Keyed by id_prop, which FindByid_prop looks up.
            /// </summary>
            public prpDataTable() : base("prp", new[] { "id_prop" }, "id_prop", typeof(int), "code", typeof(string), "shortcut", typeof(string),
                "guid", typeof(string), "smap_type", typeof(int), "unitclass", typeof(int), "unit", typeof(int))
            {
            }

            public prpRow FindByid_prop(int id_prop) => Find(id_prop);
        }

        public class prpRow : AlleVia.Common.Streams.Datasets.TypedRow
        {
            public prpRow(DataRowBuilder builder) : base(builder)
            {
            }

            public int id_prop => Get<int>("id_prop");
            public string code => Get<string>("code");
            public string shortcut => Get<string>("shortcut");
            public string guid => Get<string>("guid");
            public int smap_type => Get<int>("smap_type");
            public int unitclass => Get<int>("unitclass");
            public int unit => Get<int>("unit");
        }

        public class nameDataTable : AlleVia.Common.Streams.Datasets.TypedTable<nameRow>
        {
            /// <summary>
            /// id_prop ties each name to its prp row, and id_lang holds the Language value that
            /// GetPropID and GetProp cast to and from.
            /// </summary>
            public nameDataTable() : base("name", new[] { "id_prop", "id_lang" }, "id_prop", typeof(int), "id_lang", typeof(int), "name", typeof(string))
            {
            }
        }

        public class nameRow : AlleVia.Common.Streams.Datasets.TypedRow
        {
            public nameRow(DataRowBuilder builder) : base(builder)
            {
            }

            public int id_prop => Get<int>("id_prop");
            public int id_lang => Get<int>("id_lang");
            public string name => Get<string>("name");
        }
    }
}
