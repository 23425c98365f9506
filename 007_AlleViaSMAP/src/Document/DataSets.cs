/*
 * Typed DataSets built on the TypedTable and TypedRow helpers. Each nested table passes its name,
 * its key columns, and its column names paired with their types to the base constructor. Each row
 * class reads and writes its cells by column name. repTable only declares the report tables, while
 * ReportQuerySet, PropertyStorageSet, BookmarkSet and CatBookmarkSet create their tables and add
 * them to themselves. In ReportQuerySet, Prop and Term number their rows through an auto-increment
 * _ID, and each Clause row points to one term and one property by that _ID through two named
 * relations.
 */
using System;
using System.Data;
using System.Linq;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.Document
{
    /// <summary>The tables of the category, property and value reports.</summary>
    public class repTable : DataSet
    {
        public class CatDataTable : TypedTable<CatRow>
        {
            /// <summary>
            /// The key list holds id_cat, then each column name is followed by its type; norm and
            /// catalog are stored as plain int columns, which CatRow turns into enums.
            /// </summary>
            public CatDataTable() : base("Cat", new[] { "id_cat" }, "id_cat", typeof(int), "Branch", typeof(string), "Spec", typeof(string),
                "aGUID", typeof(string), "norm", typeof(int), "catalog", typeof(int), "SortVersion", typeof(int), "LastCat", typeof(string),
                "Version", typeof(string), "DocCount", typeof(int))
            {
            }

            public DataColumn id_catColumn => Columns["id_cat"];
            public DataColumn BranchColumn => Columns["Branch"];
            public DataColumn SpecColumn => Columns["Spec"];
            public DataColumn aGUIDColumn => Columns["aGUID"];
            public DataColumn normColumn => Columns["norm"];
            public DataColumn catalogColumn => Columns["catalog"];
            public DataColumn LastCatColumn => Columns["LastCat"];
            public DataColumn VersionColumn => Columns["Version"];
            public DataColumn DocCountColumn => Columns["DocCount"];
            public CatRow NewCatRow() => (CatRow)NewRow();
            public void AddCatRow(CatRow row) => Rows.Add(row);
            /// <summary>
            /// Looks the row up through the id_cat key declared in the constructor rather than by
            /// scanning the rows.
            /// </summary>
            public CatRow FindByid_cat(int id_cat) => Find(id_cat);
        }

        public class CatRow : TypedRow
        {
            public CatRow(DataRowBuilder builder) : base(builder)
            {
            }

            /// <summary>
            /// Every property reads through Get&lt;T&gt; and writes through the row indexer by
            /// column name, so each name here must match a column declared in the table
            /// constructor.
            /// </summary>
            public int id_cat { get => Get<int>("id_cat"); set => this["id_cat"] = value; }
            public string Branch { get => Get<string>("Branch"); set => this["Branch"] = value; }
            public string Spec { get => Get<string>("Spec"); set => this["Spec"] = value; }
            public string aGUID { get => Get<string>("aGUID"); set => this["aGUID"] = value; }
            /// <summary>
            /// The cell holds the enum's int value: the setter casts to int before storing and the
            /// getter casts back, so any int in the cell comes back as a NORM_ID even if no member
            /// has that value.
            /// </summary>
            public NORM_ID norm { get => (NORM_ID)Get<int>("norm"); set => this["norm"] = (int)value; }
            public CATALOG_ID catalog { get => (CATALOG_ID)Get<int>("catalog"); set => this["catalog"] = (int)value; }
            public int SortVersion { get => Get<int>("SortVersion"); set => this["SortVersion"] = value; }
            public string LastCat { get => Get<string>("LastCat"); set => this["LastCat"] = value; }
            public string Version { get => Get<string>("Version"); set => this["Version"] = value; }
            public int DocCount { get => Get<int>("DocCount"); set => this["DocCount"] = value; }
        }

        public class PropValDataTable : TypedTable<PropValRow>
        {
            /// <summary>
            /// One row per property value, keyed by id_prop, with the property's name, display
            /// value, class as a short, and label.
            /// </summary>
            public PropValDataTable() : base("PropVal", new[] { "id_prop" }, "id_prop", typeof(int), "Name", typeof(string), "StrVal", typeof(string),
                "Smap_type", typeof(short), "Label", typeof(string))
            {
            }

            public DataColumn id_propColumn => Columns["id_prop"];
            public DataColumn NameColumn => Columns["Name"];
            public DataColumn StrValColumn => Columns["StrVal"];
            public DataColumn Smap_typeColumn => Columns["Smap_type"];
            public DataColumn LabelColumn => Columns["Label"];
            public PropValRow NewPropValRow() => (PropValRow)NewRow();
            public void AddPropValRow(PropValRow row) => Rows.Add(row);
        }

        public class PropValRow : TypedRow
        {
            public PropValRow(DataRowBuilder builder) : base(builder)
            {
            }

            public int id_prop { get => Get<int>("id_prop"); set => this["id_prop"] = value; }
            public string Name { get => Get<string>("Name"); set => this["Name"] = value; }
            public string StrVal { get => Get<string>("StrVal"); set => this["StrVal"] = value; }
            public short Smap_type { get => Get<short>("Smap_type"); set => this["Smap_type"] = value; }
            public string Label { get => Get<string>("Label"); set => this["Label"] = value; }
        }

        public class PropDataTable : TypedTable<PropRow>
        {
            /// <summary>
            /// Passes an empty key list, unlike the two tables above, so this table has no key
            /// column to find rows by.
            /// </summary>
            public PropDataTable() : base("Prop", new string[0], "ID_GUID", typeof(string), "Name", typeof(string), "Smap_type", typeof(short), "Selected", typeof(bool))
            {
            }

            public PropRow NewPropRow() => (PropRow)NewRow();
            public void AddPropRow(PropRow row) => Rows.Add(row);
        }

        public class PropRow : TypedRow
        {
            public PropRow(DataRowBuilder builder) : base(builder)
            {
            }

            public string ID_GUID { get => Get<string>("ID_GUID"); set => this["ID_GUID"] = value; }
            public string Name { get => Get<string>("Name"); set => this["Name"] = value; }
            public short Smap_type { get => Get<short>("Smap_type"); set => this["Smap_type"] = value; }
            public bool Selected { get => Get<bool>("Selected"); set => this["Selected"] = value; }
        }
    }

    /// <summary>
    /// A query definition: the properties offered (keyed by _ID, one row per property, type and
    /// unit), and the terms with their clauses.
    /// </summary>
    public class ReportQuerySet : DataSet
    {
        /// <summary>
        /// The fields are readonly, so Prop, Term and Clause always refer to the same table objects
        /// that the constructor adds to Tables and links by the relations.
        /// </summary>
        public readonly PropDataTable Prop = new PropDataTable();
        public readonly TermDataTable Term = new TermDataTable();
        public readonly ClauseDataTable Clause = new ClauseDataTable();

        public ReportQuerySet()
        {
            DataSetName = "ReportQuerySet";
            // The tables must belong to this DataSet before Relations.Add can link their columns,
            // so AddRange has to run ahead of the two relations.
            Tables.AddRange(new DataTable[] { Prop, Term, Clause });
            // Term._ID is the parent and Clause._ID_Term the child; this overload of Relations.Add
            // also creates constraints, so a clause whose _ID_Term matches no term is rejected,
            // and GetClauseRows finds clauses through this relation name.
            Relations.Add("Term_Clause", Term.Columns["_ID"], Clause.Columns["_ID_Term"]);
            // Same pattern for properties: ClauseRow.PropRow follows Prop_Clause from a clause's
            // _ID_Prop back to the Prop row with that _ID.
            Relations.Add("Prop_Clause", Prop.Columns["_ID"], Clause.Columns["_ID_Prop"]);
        }

        /// <summary>
        /// Makes _ID number itself. With seed 1 and the default step, the first row gets 1 and the
        /// next gets 2. DefaultValue is cleared to DBNull before AutoIncrement is switched on,
        /// because a column cannot be auto-increment while it has a default value.
        /// </summary>
        private static void AutoKey(DataTable t)
        {
            t.Columns["_ID"].DefaultValue = DBNull.Value;
            t.Columns["_ID"].AutoIncrement = true;
            t.Columns["_ID"].AutoIncrementSeed = 1;
        }

        public class PropDataTable : TypedTable<PropRow>
        {
            public PropDataTable() : base("Prop", new[] { "_ID" }, "_ID", typeof(int), "ID", typeof(int), "Name", typeof(string), "SMAP_Type", typeof(short),
                "nUnitClass", typeof(int), "nUnit", typeof(int), "DisplayNameUnit", typeof(string), "CustomUnit", typeof(string))
            {
                // Runs after the base constructor has created the _ID column, which AutoKey looks
                // up by name.
                AutoKey(this);
            }

            public DataColumn _IDColumn => Columns["_ID"];
            public DataColumn SMAP_TypeColumn => Columns["SMAP_Type"];
            public DataColumn DisplayNameUnitColumn => Columns["DisplayNameUnit"];

            public PropRow AddPropRow(int ID, string Name, int SMAP_Type, int nUnitClass, int nUnit, string DisplayNameUnit, string CustomUnit)
            {
                var r = (PropRow)NewRow();
                // The values follow the constructor's column order. null in the _ID slot means no
                // value is given, so the number NewRow already drew stays. SMAP_Type arrives as
                // int and is stored in the short column.
                r.ItemArray = new object[] { null, ID, Name, SMAP_Type, nUnitClass, nUnit, DisplayNameUnit, CustomUnit };
                Rows.Add(r);
                return r;
            }

            public void RemovePropRow(PropRow row) => Rows.Remove(row);

            /// <summary>
            /// A linear search, not a key lookup: it returns the first row whose Name, SMAP_Type,
            /// nUnitClass, nUnit and CustomUnit all equal the arguments, or null when none does;
            /// two rows with the same name but a different nUnit are told apart.
            /// </summary>
            public PropRow FindByNameSMAP_TypenUnitClassnUnitCustomUnit(string Name, short SMAP_Type, int nUnitClass, int nUnit, string CustomUnit) =>
                this.Cast<PropRow>().FirstOrDefault(r => r.Name == Name && r.SMAP_Type == SMAP_Type && r.nUnitClass == nUnitClass && r.nUnit == nUnit && r.CustomUnit == CustomUnit);
        }

        public class PropRow : TypedRow
        {
            public PropRow(DataRowBuilder builder) : base(builder)
            {
            }

            public int ID { get => Get<int>("ID"); set => this["ID"] = value; }
            public string Name { get => Get<string>("Name"); set => this["Name"] = value; }
            public short SMAP_Type { get => Get<short>("SMAP_Type"); set => this["SMAP_Type"] = value; }
            public int nUnitClass { get => Get<int>("nUnitClass"); set => this["nUnitClass"] = value; }
            public int nUnit { get => Get<int>("nUnit"); set => this["nUnit"] = value; }
            public string DisplayNameUnit { get => Get<string>("DisplayNameUnit"); set => this["DisplayNameUnit"] = value; }
            public string CustomUnit { get => Get<string>("CustomUnit"); set => this["CustomUnit"] = value; }
        }

        public class TermDataTable : TypedTable<TermRow>
        {
            /// <summary>
            /// A term is just its _ID and the CNF flag; its clauses hang off it through
            /// Term_Clause.
            /// </summary>
            public TermDataTable() : base("Term", new[] { "_ID" }, "_ID", typeof(int), "CNF", typeof(bool))
            {
                AutoKey(this);
            }

            /// <summary>
            /// NewRow has already drawn the next _ID, so the returned row can be passed straight to
            /// AddClauseRow.
            /// </summary>
            public TermRow AddTermRow(bool CNF)
            {
                var r = (TermRow)NewRow();
                r.CNF = CNF;
                Rows.Add(r);
                return r;
            }
        }

        public class TermRow : TypedRow
        {
            public TermRow(DataRowBuilder builder) : base(builder)
            {
            }

            public bool CNF { get => Get<bool>("CNF"); set => this["CNF"] = value; }
            /// <summary>
            /// Follows Term_Clause from this row's _ID to every clause whose _ID_Term equals it;
            /// the array is empty when the term has no clauses.
            /// </summary>
            public ClauseRow[] GetClauseRows() => GetChildRows("Term_Clause").Cast<ClauseRow>().ToArray();
        }

        public class ClauseDataTable : TypedTable<ClauseRow>
        {
            /// <summary>
            /// No key columns: a clause is tied to its term and property only through _ID_Term and
            /// _ID_Prop.
            /// </summary>
            public ClauseDataTable() : base("Clause", new string[0], "_ID_Term", typeof(int), "_ID_Prop", typeof(int), "Use", typeof(bool),
                "Comparator", typeof(string), "StrVal", typeof(string), "DisplayName", typeof(string))
            {
            }

            /// <summary>
            /// Stores the _ID values of the given term and property rows, so both must already be
            /// in their tables to satisfy the relation constraints. DisplayName gets a copy of the
            /// property's Name at this moment, which a later rename of that property does not
            /// change.
            /// </summary>
            public ClauseRow AddClauseRow(TermRow term, PropRow prop, bool Use, string Comparator, string StrVal) =>
                AddRow(term["_ID"], prop["_ID"], Use, Comparator, StrVal, prop.Name);
        }

        public class ClauseRow : TypedRow
        {
            public ClauseRow(DataRowBuilder builder) : base(builder)
            {
            }

            public bool Use { get => Get<bool>("Use"); set => this["Use"] = value; }
            public string Comparator { get => Get<string>("Comparator"); set => this["Comparator"] = value; }
            public string StrVal { get => Get<string>("StrVal"); set => this["StrVal"] = value; }
            public string DisplayName { get => Get<string>("DisplayName"); set => this["DisplayName"] = value; }
            /// <summary>
            /// The Prop row whose _ID equals this clause's _ID_Prop, found through Prop_Clause.
            /// </summary>
            public PropRow PropRow => (PropRow)GetParentRow("Prop_Clause");
        }
    }

    /// <summary>The ordered, shown-or-hidden property columns kept by PropertyStorage.</summary>
    public class PropertyStorageSet : DataSet
    {
        public readonly PropDataTable Prop = new PropDataTable();

        public PropertyStorageSet()
        {
            // DataSetName also becomes the root element name when the set is written as XML.
            DataSetName = "PropertyStorageSet";
            Tables.Add(Prop);
        }

        public class PropDataTable : TypedTable<PropRow>
        {
            /// <summary>
            /// Keyed by GUID, which FindByGUID searches; ID_Prop is an ordinary column here, not
            /// the key.
            /// </summary>
            public PropDataTable() : base("Prop", new[] { "GUID" }, "ID_Prop", typeof(int), "SMAPType", typeof(int), "GUID", typeof(string),
                "Visible", typeof(bool), "DisplayName", typeof(string), "Order", typeof(int))
            {
            }

            public DataColumn SMAPTypeColumn => Columns["SMAPType"];
            public DataColumn DisplayNameColumn => Columns["DisplayName"];
            public DataColumn OrderColumn => Columns["Order"];
            /// <summary>
            /// The values go in the constructor's column order, ID_Prop through Order.
            /// </summary>
            public PropRow AddPropRow(int ID_Prop, int SMAPType, string GUID, bool Visible, string DisplayName, int Order) =>
                AddRow(ID_Prop, SMAPType, GUID, Visible, DisplayName, Order);
            public void RemovePropRow(PropRow row) => Rows.Remove(row);
            public PropRow FindByGUID(string GUID) => Find(GUID);
        }

        public class PropRow : TypedRow
        {
            public PropRow(DataRowBuilder builder) : base(builder)
            {
            }

            public int ID_Prop { get => Get<int>("ID_Prop"); set => this["ID_Prop"] = value; }
            public int SMAPType { get => Get<int>("SMAPType"); set => this["SMAPType"] = value; }
            public string GUID { get => Get<string>("GUID"); set => this["GUID"] = value; }
            public bool Visible { get => Get<bool>("Visible"); set => this["Visible"] = value; }
            public string DisplayName { get => Get<string>("DisplayName"); set => this["DisplayName"] = value; }
            public int Order { get => Get<int>("Order"); set => this["Order"] = value; }
        }
    }

    /// <summary>The bookmarked files (document.bmk).</summary>
    public class BookmarkSet : DataSet
    {
        public readonly BookmarkDataTable Bookmark = new BookmarkDataTable();

        public BookmarkSet()
        {
            DataSetName = "BookmarkSet";
            Tables.Add(Bookmark);
        }

        public class BookmarkDataTable : TypedTable<BookmarkRow>
        {
            /// <summary>
            /// The file path is both the only column and the key, so FindByFilePath takes the full
            /// path exactly as it was added.
            /// </summary>
            public BookmarkDataTable() : base("Bookmark", new[] { "FilePath" }, "FilePath", typeof(string))
            {
            }

            public BookmarkRow AddBookmarkRow(string FilePath) => AddRow(FilePath);
            public void RemoveBookmarkRow(BookmarkRow row) => Rows.Remove(row);
            public BookmarkRow FindByFilePath(string FilePath) => Find(FilePath);
        }

        public class BookmarkRow : TypedRow
        {
            public BookmarkRow(DataRowBuilder builder) : base(builder)
            {
            }

            public string FilePath { get => Get<string>("FilePath"); set => this["FilePath"] = value; }
        }
    }

    /// <summary>The category branches bookmarked in the category tree.</summary>
    public class CatBookmarkSet : DataSet
    {
        public readonly CatBmkDataTable CatBmk = new CatBmkDataTable();

        public CatBookmarkSet()
        {
            DataSetName = "CatBookmarkSet";
            Tables.Add(CatBmk);
        }

        public class CatBmkDataTable : TypedTable<CatBmkRow>
        {
            /// <summary>
            /// Same single-column form as BookmarkDataTable, with UpPath as the only column and the
            /// key.
            /// </summary>
            public CatBmkDataTable() : base("CatBmk", new[] { "UpPath" }, "UpPath", typeof(string))
            {
            }

            public CatBmkRow AddCatBmkRow(string UpPath) => AddRow(UpPath);
            public void RemoveCatBmkRow(CatBmkRow row) => Rows.Remove(row);
            public CatBmkRow FindByUpPath(string UpPath) => Find(UpPath);
        }

        public class CatBmkRow : TypedRow
        {
            public CatBmkRow(DataRowBuilder builder) : base(builder)
            {
            }

            public string UpPath { get => Get<string>("UpPath"); set => this["UpPath"] = value; }
        }
    }
}
