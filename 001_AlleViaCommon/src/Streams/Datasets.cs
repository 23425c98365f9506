/*
 * Typed ADO.NET tables for the data streams of a parts catalogue, each DataSet holding a fixed set
 * of TypedTable subclasses. A table is declared by passing its name, its primary-key columns and
 * name/type column pairs to the TypedTable constructor, which builds the columns with non-null
 * defaults. Rows are created through NewRowFromBuilder as the matching TypedRow subclass, whose
 * properties read columns by name through Get. The Add methods fill columns in declaration order,
 * and the FindBy methods look rows up by primary key, returning null when none matches. Tables
 * without a key accept duplicate rows.
 */
using System;
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>Base of the typed tables: named columns with defaults (no DBNull), typed rows, LINQ over the rows.</summary>
	public abstract class TypedTable<TRow> : TypedTableBase<TRow> where TRow : DataRow
	{
		/// <summary>
		/// Shortcut for tables in which every column gets a non-null default.
		/// </summary>
		protected TypedTable(string name, string[] key, params object[] cols) : this(name, key, new string[0], cols)
		{
		}

		/// <summary>cols: name, type pairs; a column named in nullCols keeps DBNull as its default.</summary>
		protected TypedTable(string name, string[] key, string[] nullCols, params object[] cols)
		{
			TableName = name;
			// cols alternates names and types, so i steps by two and cols must have an even
			// length. ("iLangID", typeof(int), "strCatPath", typeof(string)) gives two columns,
			// iLangID at index 0 and strCatPath at index 1.
			for (int i = 0; i < cols.Length; i += 2)
			{
				var t = (Type)cols[i + 1];
				var c = Columns.Add((string)cols[i], t);
				// Defaults make new rows hold typed values instead of DBNull: "" for strings,
				// DateTime.MinValue for dates, and the zero value for other value types (0, 0.0,
				// false). Strings need their own case because
				// Activator.CreateInstance(typeof(string)) throws, as string has no parameterless
				// constructor.
				if (Array.IndexOf(nullCols, c.ColumnName) < 0)
					c.DefaultValue = t == typeof(string) ? "" : t == typeof(DateTime) ? (object)DateTime.MinValue : Activator.CreateInstance(t);
			}
			// Setting PrimaryKey adds a unique constraint and enables Rows.Find. A second row with
			// the same key values then throws ConstraintException on Rows.Add; with no key columns
			// the table has neither the constraint nor the lookup.
			if (key.Length > 0) PrimaryKey = Array.ConvertAll(key, k => Columns[k]);
		}

		public int Count => Rows.Count;

		/// <summary>
		/// The cast holds because every row of this table is made by NewRowFromBuilder.
		/// </summary>
		public TRow this[int index] => (TRow)Rows[index];

		protected override Type GetRowType() => typeof(TRow);

		/// <summary>
		/// The row is built by reflection, so every row class needs a public constructor taking a
		/// DataRowBuilder.
		/// </summary>
		protected override DataRow NewRowFromBuilder(DataRowBuilder builder) => (TRow)Activator.CreateInstance(typeof(TRow), builder);

		/// <summary>
		/// DataTable calls this when it clones itself, so each derived table needs a parameterless
		/// constructor and a clone keeps the subclass.
		/// </summary>
		protected override DataTable CreateInstance() => (DataTable)Activator.CreateInstance(GetType());

		/// <summary>
		/// Values fill columns by position in declaration order. Columns past the last value keep
		/// their defaults, so AddRow() with no values gives a row of defaults; more values than
		/// columns throws.
		/// </summary>
		protected TRow AddRow(params object[] values)
		{
			var r = (TRow)NewRow();
			for (int i = 0; i < values.Length; i++) r[i] = values[i];
			Rows.Add(r);
			return r;
		}

		/// <summary>
		/// Key values go in the order of the key columns; with no match Rows.Find returns null,
		/// which the cast passes through.
		/// </summary>
		protected TRow Find(params object[] key) => (TRow)Rows.Find(key);
	}

	public class TypedRow : DataRow
	{
		public TypedRow(DataRowBuilder builder) : base(builder)
		{
		}

		/// <summary>
		/// Unboxes the column value, so T must be the column's exact type: Get&lt;int&gt; on an int
		/// column works, while Get&lt;long&gt; on it throws InvalidCastException.
		/// </summary>
		protected T Get<T>(string column) => (T)this[column];
	}

	/// <summary>Header, category and part data of a parts stream (stream "SMAPInfo").</summary>
	public class InfoDataSet : DataSet
	{
		/// <summary>
		/// The tables are made with the DataSet, and the constructor adds them under it in this
		/// order.
		/// </summary>
		public readonly HeaderDataTable Header = new HeaderDataTable();
		public readonly LangInfoDataTable LangInfo = new LangInfoDataTable();
		public readonly PartLangInfoDataTable PartLangInfo = new PartLangInfoDataTable();
		public readonly PartInfoDataTable PartInfo = new PartInfoDataTable();

		public InfoDataSet()
		{
			DataSetName = "InfoDataSet";
			Tables.AddRange(new DataTable[] { Header, LangInfo, PartLangInfo, PartInfo });
		}

		public class HeaderDataTable : TypedTable<HeaderRow>
		{
			/// <summary>
			/// No key columns: the header is a single row, reached through Row, which adds it on
			/// first read.
			/// </summary>
			public HeaderDataTable() : base("Header", new string[0], "nStreamType", typeof(int), "strPartVersion", typeof(string),
				"dtPartDate", typeof(DateTime), "nNormID", typeof(int), "nCatalogID", typeof(int), "guidCat", typeof(string),
				"strVisNavCat", typeof(string), "strPreviewCode", typeof(string))
			{
			}

			/// <summary>The one header row, created on first use.</summary>
			public HeaderRow Row => Count > 0 ? this[0] : AddRow();
		}

		public class HeaderRow : TypedRow
		{
			public HeaderRow(DataRowBuilder builder) : base(builder)
			{
			}
		}

		public class LangInfoDataTable : TypedTable<LangInfoRow>
		{
			/// <summary>
			/// Keyed by iLangID, so a catalogue has one path and specification per language; a
			/// second row for a language throws.
			/// </summary>
			public LangInfoDataTable() : base("LangInfo", new[] { "iLangID" }, "iLangID", typeof(int), "strCatPath", typeof(string), "strCatSpec", typeof(string))
			{
			}

			/// <summary>
			/// Arguments follow the column order, which AddRow relies on.
			/// </summary>
			public LangInfoRow AddLangInfoRow(int iLangID, string strCatPath, string strCatSpec) => AddRow(iLangID, strCatPath, strCatSpec);

			public LangInfoRow FindByiLangID(int iLangID) => Find(iLangID);
		}

		public class LangInfoRow : TypedRow
		{
			public LangInfoRow(DataRowBuilder builder) : base(builder)
			{
			}

			/// <summary>
			/// Setting iLangID changes the row's key; a value another row already has throws
			/// ConstraintException.
			/// </summary>
			public int iLangID { get => Get<int>("iLangID"); set => this["iLangID"] = value; }
			public string strCatPath { get => Get<string>("strCatPath"); set => this["strCatPath"] = value; }
			public string strCatSpec { get => Get<string>("strCatSpec"); set => this["strCatSpec"] = value; }
		}

		public class PartLangInfoDataTable : TypedTable<PartLangInfoRow>
		{
			/// <summary>
			/// Composite key (iPart, iLangID): a part has at most one name, file name and folder
			/// per language, and FindByiPartiLangID takes the values in that order.
			/// </summary>
			public PartLangInfoDataTable() : base("PartLangInfo", new[] { "iPart", "iLangID" }, "iPart", typeof(int), "iLangID", typeof(int),
				"strPartName", typeof(string), "strPartFileName", typeof(string), "strPartFolder", typeof(string))
			{
			}

			public PartLangInfoRow AddPartLangInfoRow(int iPart, int iLangID, string strPartName, string strPartFileName, string strPartFolder) =>
				AddRow(iPart, iLangID, strPartName, strPartFileName, strPartFolder);

			public PartLangInfoRow FindByiPartiLangID(int iPart, int iLangID) => Find(iPart, iLangID);
		}

		public class PartLangInfoRow : TypedRow
		{
			public PartLangInfoRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strPartName { get => Get<string>("strPartName"); set => this["strPartName"] = value; }
			public string strPartFileName { get => Get<string>("strPartFileName"); set => this["strPartFileName"] = value; }
			public string strPartFolder { get => Get<string>("strPartFolder"); set => this["strPartFolder"] = value; }
		}

		public class PartInfoDataTable : TypedTable<PartInfoRow>
		{
			/// <summary>
			/// Keyed by iPart alone: one priority and GUID per part.
			/// </summary>
			public PartInfoDataTable() : base("PartInfo", new[] { "iPart" }, "iPart", typeof(int), "nPriority", typeof(int), "guidPart", typeof(string))
			{
			}

			public PartInfoRow AddPartInfoRow(int iPart, int nPriority, string guidPart) => AddRow(iPart, nPriority, guidPart);

			public PartInfoRow FindByiPart(int iPart) => Find(iPart);
		}

		public class PartInfoRow : TypedRow
		{
			public PartInfoRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int nPriority { get => Get<int>("nPriority"); set => this["nPriority"] = value; }
			public string guidPart { get => Get<string>("guidPart"); set => this["guidPart"] = value; }
		}
	}

	/// <summary>Characteristics of a parts stream (stream "SMAPProps"): definitions, names and values per part.</summary>
	public class PropertyDataSet : DataSet
	{
		/// <summary>
		/// Lang, Part and Val share the iProp column with Type. No relation or foreign-key
		/// constraint is declared between them, so rows can be added in any order.
		/// </summary>
		public readonly TypeDataTable Type = new TypeDataTable();
		public readonly LangDataTable Lang = new LangDataTable();
		public readonly PartDataTable Part = new PartDataTable();
		public readonly ValDataTable Val = new ValDataTable();

		public PropertyDataSet()
		{
			DataSetName = "PropertyDataSet";
			Tables.AddRange(new DataTable[] { Type, Lang, Part, Val });
		}

		public class TypeDataTable : TypedTable<TypeRow>
		{
			/// <summary>
			/// Keyed by iProp. The table has no Add method of its own, since AddRow is protected;
			/// outside code adds rows through NewRow and Rows.Add.
			/// </summary>
			public TypeDataTable() : base("Type", new[] { "iProp" }, "iProp", typeof(int), "guidProp", typeof(string), "nPropClass", typeof(int),
				"nUnitClass", typeof(int), "nUnit", typeof(int), "strCustomUnit", typeof(string), "strVariable", typeof(string),
				"nMultiValClass", typeof(int), "nFlags", typeof(int), "strDesc", typeof(string))
			{
			}

			public TypeRow FindByiProp(int iProp) => Find(iProp);
		}

		public class TypeRow : TypedRow
		{
			public TypeRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int iProp { get => Get<int>("iProp"); set => this["iProp"] = value; }
			public string guidProp { get => Get<string>("guidProp"); set => this["guidProp"] = value; }
			public int nUnitClass { get => Get<int>("nUnitClass"); set => this["nUnitClass"] = value; }
			public int nUnit { get => Get<int>("nUnit"); set => this["nUnit"] = value; }
			public string strCustomUnit { get => Get<string>("strCustomUnit"); set => this["strCustomUnit"] = value; }
			public string strVariable { get => Get<string>("strVariable"); set => this["strVariable"] = value; }
			public int nMultiValClass { get => Get<int>("nMultiValClass"); set => this["nMultiValClass"] = value; }
			public int nFlags { get => Get<int>("nFlags"); set => this["nFlags"] = value; }
			public string strDesc { get => Get<string>("strDesc"); set => this["strDesc"] = value; }
		}

		public class LangDataTable : TypedTable<LangRow>
		{
			/// <summary>
			/// Key (iProp, iLangID): one name per characteristic per language.
			/// </summary>
			public LangDataTable() : base("Lang", new[] { "iProp", "iLangID" }, "iProp", typeof(int), "iLangID", typeof(int), "strName", typeof(string))
			{
			}

			public LangRow AddLangRow(int iProp, int iLangID, string strName) => AddRow(iProp, iLangID, strName);

			public LangRow FindByiPropiLangID(int iProp, int iLangID) => Find(iProp, iLangID);
		}

		public class LangRow : TypedRow
		{
			public LangRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int iProp { get => Get<int>("iProp"); set => this["iProp"] = value; }
			public int iLangID { get => Get<int>("iLangID"); set => this["iLangID"] = value; }
			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
		}

		public class PartDataTable : TypedTable<PartRow>
		{
			/// <summary>
			/// Key (iProp, iPart) records that a part has the characteristic; bIsDef defaults to
			/// false.
			/// </summary>
			public PartDataTable() : base("Part", new[] { "iProp", "iPart" }, "iProp", typeof(int), "iPart", typeof(int), "bIsDef", typeof(bool))
			{
			}

			public PartRow FindByiPropiPart(int iProp, int iPart) => Find(iProp, iPart);
		}

		public class PartRow : TypedRow
		{
			public PartRow(DataRowBuilder builder) : base(builder)
			{
			}

			public bool bIsDef { get => Get<bool>("bIsDef"); set => this["bIsDef"] = value; }
		}

		/// <summary>Values of a characteristic in a part; an interval keeps its second bound in iVal 1.</summary>
		public class ValDataTable : TypedTable<ValRow>
		{
			/// <summary>
			/// Key (iProp, iPart, iVal): iVal tells apart the several values of one characteristic
			/// in one part, such as the two bounds of an interval.
			/// </summary>
			public ValDataTable() : base("Val", new[] { "iProp", "iPart", "iVal" }, "iProp", typeof(int), "iPart", typeof(int), "iVal", typeof(int),
				"numVal", typeof(double), "strVal", typeof(string), "nValFormat", typeof(int))
			{
			}

			public ValRow FindByiPropiPartiVal(int iProp, int iPart, int iVal) => Find(iProp, iPart, iVal);
		}

		public class ValRow : TypedRow
		{
			public ValRow(DataRowBuilder builder) : base(builder)
			{
			}

			/// <summary>
			/// Each value row carries both numVal and strVal, defaulting to 0.0 and "" when not
			/// set.
			/// </summary>
			public double numVal { get => Get<double>("numVal"); set => this["numVal"] = value; }
			public string strVal { get => Get<string>("strVal"); set => this["strVal"] = value; }
			public int nValFormat { get => Get<int>("nValFormat"); set => this["nValFormat"] = value; }
		}
	}

	/// <summary>Generation data (stream "SMAPGen"): CAD variables and thread features per variant.</summary>
	public class GenStreamSet : DataSet
	{
		/// <summary>
		/// None of the three tables has a key; their rows belong to a variant only through equal
		/// idVariant values.
		/// </summary>
		public readonly VarsDataTable Vars = new VarsDataTable();
		public readonly ThreadsDataTable Threads = new ThreadsDataTable();
		public readonly PropsDataTable Props = new PropsDataTable();

		public GenStreamSet()
		{
			DataSetName = "GenStreamSet";
			Tables.AddRange(new DataTable[] { Vars, Threads, Props });
		}

		/// <summary>File properties of the variants: a class, an id (standard and CAD) or a name (custom), and the value.</summary>
		public class PropsDataTable : TypedTable<PropsRow>
		{
			/// <summary>
			/// nPropClass is a short column, so AddPropsRow takes a short and the default is
			/// (short)0; without a key, the same iProp may repeat.
			/// </summary>
			public PropsDataTable() : base("Props", new string[0], "iProp", typeof(int), "idVariant", typeof(int), "nPropClass", typeof(short),
				"idProp", typeof(int), "strName", typeof(string), "strValue", typeof(string))
			{
			}

			public PropsRow AddPropsRow(int iProp, int idVariant, short nPropClass, int idProp, string strName, string strValue) =>
				AddRow(iProp, idVariant, nPropClass, idProp, strName, strValue);
		}

		public class PropsRow : TypedRow
		{
			public PropsRow(DataRowBuilder builder) : base(builder)
			{
			}
		}

		public class VarsDataTable : TypedTable<VarsRow>
		{
			/// <summary>
			/// With no key, the same strVariable and idVariant can be added twice, and readers see
			/// both rows.
			/// </summary>
			public VarsDataTable() : base("Vars", new string[0], "strVariable", typeof(string), "idVariant", typeof(int), "nValue", typeof(double), "strUnit", typeof(string))
			{
			}

			public VarsRow AddVarsRow(string strVariable, int idVariant, double nValue, string strUnit) => AddRow(strVariable, idVariant, nValue, strUnit);
		}

		public class VarsRow : TypedRow
		{
			public VarsRow(DataRowBuilder builder) : base(builder)
			{
			}

			/// <summary>
			/// Read-only properties; these values change only through the row indexer or when the
			/// row is added.
			/// </summary>
			public string strVariable => Get<string>("strVariable");
			public double nValue => Get<double>("nValue");
			public string strUnit => Get<string>("strUnit");
		}

		public class ThreadsDataTable : TypedTable<ThreadsRow>
		{
			/// <summary>
			/// Threads of a variant, one row per feature and value, repeats allowed.
			/// </summary>
			public ThreadsDataTable() : base("Threads", new string[0], "idVariant", typeof(int), "strFeature", typeof(string), "strValue", typeof(string))
			{
			}

			public ThreadsRow AddThreadsRow(int idVariant, string strFeature, string strValue) => AddRow(idVariant, strFeature, strValue);
		}

		public class ThreadsRow : TypedRow
		{
			public ThreadsRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strFeature => Get<string>("strFeature");
			public string strValue => Get<string>("strValue");
		}
	}

	/// <summary>Fastener feature data (stream "SMAPBC"): the class and its attribute values per part.</summary>
	public class BCDataSet : DataSet
	{
		/// <summary>
		/// A single table holding the attribute values of each part.
		/// </summary>
		public readonly VarDataTable Var = new VarDataTable();

		public BCDataSet()
		{
			DataSetName = "BCDataSet";
			Tables.Add(Var);
		}

		public class VarDataTable : TypedTable<VarRow>
		{
			/// <summary>
			/// Key (iPart, idAttr): one value per attribute per part, each row carrying text and
			/// number with defaults "" and 0.0.
			/// </summary>
			public VarDataTable() : base("Var", new[] { "iPart", "idAttr" }, "iPart", typeof(int), "idAttr", typeof(int), "strVal", typeof(string),
				"numVal", typeof(double), "nValFormat", typeof(int), "nUnit", typeof(int))
			{
			}

			public VarRow AddVarRow(int iPart, int idAttr, string strVal, double numVal, int nValFormat, int nUnit) => AddRow(iPart, idAttr, strVal, numVal, nValFormat, nUnit);

			public VarRow FindByiPartidAttr(int iPart, int idAttr) => Find(iPart, idAttr);
		}

		public class VarRow : TypedRow
		{
			public VarRow(DataRowBuilder builder) : base(builder)
			{
			}

			/// <summary>
			/// iPart is part of the key, so setting it moves the row to another key; a key another
			/// row holds throws ConstraintException.
			/// </summary>
			public int iPart { get => Get<int>("iPart"); set => this["iPart"] = value; }
			public int idAttr => Get<int>("idAttr");
			public string strVal { get => Get<string>("strVal"); set => this["strVal"] = value; }
			public double numVal { get => Get<double>("numVal"); set => this["numVal"] = value; }
			public int nValFormat { get => Get<int>("nValFormat"); set => this["nValFormat"] = value; }
			public int nUnit { get => Get<int>("nUnit"); set => this["nUnit"] = value; }
		}
	}

	/// <summary>Piping data (stream "SMAPPiping"): coordinate systems, their attributes and values per part.</summary>
	public class PipingStreamSet : DataSet
	{
		/// <summary>
		/// CS and Attr list coordinate systems and attributes; Var holds each part's values for
		/// them, tied by equal iCS and strAttr values.
		/// </summary>
		public readonly CSDataTable CS = new CSDataTable();
		public readonly AttrDataTable Attr = new AttrDataTable();
		public readonly VarDataTable Var = new VarDataTable();

		public PipingStreamSet()
		{
			DataSetName = "PipingStreamSet";
			Tables.AddRange(new DataTable[] { CS, Attr, Var });
		}

		public class CSDataTable : TypedTable<CSRow>
		{
			/// <summary>
			/// Keyed by iCS, one name per coordinate system.
			/// </summary>
			public CSDataTable() : base("CS", new[] { "iCS" }, "iCS", typeof(int), "strName", typeof(string))
			{
			}

			public CSRow AddCSRow(int iCS, string strName) => AddRow(iCS, strName);

			public CSRow FindByiCS(int iCS) => Find(iCS);
		}

		public class CSRow : TypedRow
		{
			public CSRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
		}

		public class AttrDataTable : TypedTable<AttrRow>
		{
			/// <summary>
			/// Keyed by the attribute name. The DataSet's CaseSensitive defaults to false, so
			/// FindBystrAttr("DN") also finds a row stored as "dn".
			/// </summary>
			public AttrDataTable() : base("Attr", new[] { "strAttr" }, "strAttr", typeof(string), "nUnitClass", typeof(int), "nUnit", typeof(int))
			{
			}

			public AttrRow AddAttrRow(string strAttr, int nUnitClass, int nUnit) => AddRow(strAttr, nUnitClass, nUnit);

			public AttrRow FindBystrAttr(string strAttr) => Find(strAttr);
		}

		public class AttrRow : TypedRow
		{
			public AttrRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strAttr => Get<string>("strAttr");
			public int nUnitClass { get => Get<int>("nUnitClass"); set => this["nUnitClass"] = value; }
			public int nUnit { get => Get<int>("nUnit"); set => this["nUnit"] = value; }
		}

		public class VarDataTable : TypedTable<VarRow>
		{
			/// <summary>
			/// Key (iPart, iCS, strAttr): one value per attribute per coordinate system per part.
			/// </summary>
			public VarDataTable() : base("Var", new[] { "iPart", "iCS", "strAttr" }, "iPart", typeof(int), "iCS", typeof(int), "strAttr", typeof(string),
				"strVal", typeof(string), "numVal", typeof(double), "nValFormat", typeof(int))
			{
			}

			public VarRow AddVarRow(int iPart, int iCS, string strAttr, string strVal, double numVal, int nValFormat) => AddRow(iPart, iCS, strAttr, strVal, numVal, nValFormat);

			public VarRow FindByiPartiCSstrAttr(int iPart, int iCS, string strAttr) => Find(iPart, iCS, strAttr);
		}

		public class VarRow : TypedRow
		{
			public VarRow(DataRowBuilder builder) : base(builder)
			{
			}

			/// <summary>
			/// Setting iPart changes the row's key and throws ConstraintException when another row
			/// already has the resulting key.
			/// </summary>
			public int iPart { get => Get<int>("iPart"); set => this["iPart"] = value; }
			public int iCS => Get<int>("iCS");
			public string strAttr => Get<string>("strAttr");
			public string strVal { get => Get<string>("strVal"); set => this["strVal"] = value; }
			public double numVal { get => Get<double>("numVal"); set => this["numVal"] = value; }
			public int nValFormat { get => Get<int>("nValFormat"); set => this["nValFormat"] = value; }
		}
	}
	/// <summary>GUIDs of old characteristics and the GUIDs they became (file OldStreamData.xml).</summary>
	public class OldStreamSet : DataSet
	{
		/// <summary>
		/// A single table mapping old characteristic GUIDs to new ones.
		/// </summary>
		public readonly CharGuidConvDataTable CharGuidConv = new CharGuidConvDataTable();

		public OldStreamSet()
		{
			DataSetName = "OldStreamSet";
			Tables.Add(CharGuidConv);
		}

		public class CharGuidConvDataTable : TypedTable<CharGuidConvRow>
		{
			/// <summary>
			/// Keyed by guidOld, so an old GUID maps to one new GUID. FindByguidOld returns null
			/// for a GUID with no mapping and, comparing without case by default, matches GUIDs
			/// written in either case.
			/// </summary>
			public CharGuidConvDataTable() : base("CharGuidConv", new[] { "guidOld" }, "guidOld", typeof(string), "guidNew", typeof(string))
			{
			}

			public CharGuidConvRow FindByguidOld(string guidOld) => Find(guidOld);
		}

		public class CharGuidConvRow : TypedRow
		{
			public CharGuidConvRow(DataRowBuilder builder) : base(builder)
			{
			}

			/// <summary>
			/// guidNew is "" when the row was added without it.
			/// </summary>
			public string guidNew => Get<string>("guidNew");
		}
	}
}
