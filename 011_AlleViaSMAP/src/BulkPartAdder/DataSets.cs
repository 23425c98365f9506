/*
 * Defines three typed data sets for the part wizard. MultiInfoSet keeps everything over all
 * languages, keyed by integer ids of languages, properties and variants, and ties the child tables
 * to these by relations. SingleLangEditSet holds one language's header, properties and part rows
 * as the grids show them. ExtPropSet holds what the extension of existing parts needs. Every table
 * is a TypedTable built from its name, an array of key columns and then name-and-type pairs in
 * column order; every typed row reads and writes its cells by those column names.
 */
using System.Data;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>All languages, properties, variants and values of the parts the wizard adds.</summary>
	public class MultiInfoSet : DataSet
	{
		/// <summary>
		/// Each table is created with the set and held in a readonly field, so the references stay
		/// the same for the set's whole life.
		/// </summary>
		public readonly LangDefDataTable LangDef = new LangDefDataTable();
		public readonly HeaderDataTable Header = new HeaderDataTable();
		public readonly PropDefDataTable PropDef = new PropDefDataTable();
		public readonly PropNamesDataTable PropNames = new PropNamesDataTable();
		public readonly VarDefDataTable VarDef = new VarDefDataTable();
		public readonly VarNamesDataTable VarNames = new VarNamesDataTable();
		public readonly PropValsDataTable PropVals = new PropValsDataTable();
		public readonly FeatPropsDataTable FeatProps = new FeatPropsDataTable();
		public readonly ExtPropValsDataTable ExtPropVals = new ExtPropValsDataTable();
		public readonly ExtVarNamesDataTable ExtVarNames = new ExtVarNamesDataTable();
		public readonly InputMapDataTable InputMap = new InputMapDataTable();

		public MultiInfoSet()
		{
			DataSetName = "MultiInfoSet";
			// The tables must be in the set before the relations below are added, because both
			// columns of a relation have to belong to tables of the same data set.
			Tables.AddRange(new DataTable[] { LangDef, Header, PropDef, PropNames, VarDef, VarNames, PropVals, FeatProps, ExtPropVals, ExtVarNames, InputMap });
			// Deleting a language, property or variant deletes its names, values and input row.
			Relations.Add(LangDef.Columns["idLang"], PropNames.Columns["idLang"]);
			// Each relation also holds child ids to existing parents, so a name, value or
			// input-map row can only be added once its language, property or variant row is in
			// place. FeatProps and Header are tied to nothing, and ExtPropVals and ExtVarNames
			// only through idProp and idLang.
			Relations.Add(LangDef.Columns["idLang"], VarNames.Columns["idLang"]);
			Relations.Add(LangDef.Columns["idLang"], ExtVarNames.Columns["idLang"]);
			Relations.Add(PropDef.Columns["idProp"], PropNames.Columns["idProp"]);
			Relations.Add(PropDef.Columns["idProp"], PropVals.Columns["idProp"]);
			Relations.Add(PropDef.Columns["idProp"], ExtPropVals.Columns["idProp"]);
			Relations.Add(VarDef.Columns["idVar"], VarNames.Columns["idVar"]);
			Relations.Add(VarDef.Columns["idVar"], PropVals.Columns["idVar"]);
			Relations.Add(VarDef.Columns["idVar"], InputMap.Columns["idVar"]);
		}

		public class LangDefDataTable : TypedTable<LangDefRow>
		{
			/// <summary>
			/// The key is idLang alone, so each language appears once; the remaining arguments are
			/// the column names with their types.
			/// </summary>
			public LangDefDataTable() : base("LangDef", new[] { "idLang" }, "idLang", typeof(int), "strCatName", typeof(string), "strCatSpec", typeof(string), "extCommonPattern", typeof(string))
			{
			}

			/// <summary>
			/// Passes the values in the order the constructor declares the columns, as every Add
			/// method in this file does; a new column has to go into both in the same place.
			/// </summary>
			public LangDefRow AddLangDefRow(int idLang, string strCatName, string strCatSpec, string extCommonPattern) => AddRow(idLang, strCatName, strCatSpec, extCommonPattern);

			public LangDefRow FindByidLang(int idLang) => Find(idLang);
		}

		public class LangDefRow : TypedRow
		{
			public LangDefRow(DataRowBuilder builder) : base(builder)
			{
			}

			/// <summary>
			/// Each typed property reads its cell with Get&lt;T&gt; and writes it through the
			/// indexer, both by the column name from the constructor, so a misspelt name only shows
			/// at run time.
			/// </summary>
			public int idLang { get => Get<int>("idLang"); set => this["idLang"] = value; }
			public string strCatName { get => Get<string>("strCatName"); set => this["strCatName"] = value; }
			public string strCatSpec { get => Get<string>("strCatSpec"); set => this["strCatSpec"] = value; }
			public string extCommonPattern { get => Get<string>("extCommonPattern"); set => this["extCommonPattern"] = value; }
		}

		public class HeaderDataTable : TypedTable<HeaderRow>
		{
			/// <summary>
			/// The empty key array leaves the header without a key, which is why it has no Find
			/// method, unlike the keyed tables.
			/// </summary>
			public HeaderDataTable() : base("Header", new string[0], "partVersion", typeof(string), "partDate", typeof(string), "strCatalog", typeof(string),
				"strNorm", typeof(string), "guidCat", typeof(string), "strVNC", typeof(string), "strPreviewCode", typeof(string), "extGenFilenames", typeof(bool))
			{
			}

			public HeaderRow AddHeaderRow(string partVersion, string partDate, string strCatalog, string strNorm, string guidCat, string strVNC, string strPreviewCode, bool extGenFilenames) =>
				AddRow(partVersion, partDate, strCatalog, strNorm, guidCat, strVNC, strPreviewCode, extGenFilenames);
		}

		public class HeaderRow : TypedRow
		{
			public HeaderRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string partVersion { get => Get<string>("partVersion"); set => this["partVersion"] = value; }
			public string partDate { get => Get<string>("partDate"); set => this["partDate"] = value; }
			public string strCatalog { get => Get<string>("strCatalog"); set => this["strCatalog"] = value; }
			public string strNorm { get => Get<string>("strNorm"); set => this["strNorm"] = value; }
			public string guidCat { get => Get<string>("guidCat"); set => this["guidCat"] = value; }
			public string strVNC { get => Get<string>("strVNC"); set => this["strVNC"] = value; }
			public string strPreviewCode { get => Get<string>("strPreviewCode"); set => this["strPreviewCode"] = value; }
			public bool extGenFilenames { get => Get<bool>("extGenFilenames"); set => this["extGenFilenames"] = value; }
		}

		public class PropDefDataTable : TypedTable<PropDefRow>
		{
			/// <summary>
			/// strDefault is a column here and is set by AddPropDefRow, but PropDefRow has no
			/// property for it, so it is read through the indexer.
			/// </summary>
			public PropDefDataTable() : base("PropDef", new[] { "idProp" }, "idProp", typeof(int), "nPropClass", typeof(int), "strUnitClass", typeof(string),
				"strUnit", typeof(string), "strVariable", typeof(string), "strLabel", typeof(string), "guidProp", typeof(string), "strDefault", typeof(string),
				"nFlags", typeof(int), "bOriginal", typeof(bool), "extValCount", typeof(int), "extAddToPartName", typeof(bool))
			{
			}

			public PropDefRow AddPropDefRow(int idProp, int nPropClass, string strUnitClass, string strUnit, string strVariable, string strLabel, string guidProp, string strDefault,
				int nFlags, bool bOriginal, int extValCount, bool extAddToPartName) =>
				AddRow(idProp, nPropClass, strUnitClass, strUnit, strVariable, strLabel, guidProp, strDefault, nFlags, bOriginal, extValCount, extAddToPartName);

			/// <summary>
			/// idProp is the key that PropNames, PropVals and ExtPropVals rows point to through the
			/// relations.
			/// </summary>
			public PropDefRow FindByidProp(int idProp) => Find(idProp);
		}

		public class PropDefRow : TypedRow
		{
			public PropDefRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int idProp { get => Get<int>("idProp"); set => this["idProp"] = value; }
			public int nPropClass { get => Get<int>("nPropClass"); set => this["nPropClass"] = value; }
			public string strUnitClass { get => Get<string>("strUnitClass"); set => this["strUnitClass"] = value; }
			public string strUnit { get => Get<string>("strUnit"); set => this["strUnit"] = value; }
			public string strVariable { get => Get<string>("strVariable"); set => this["strVariable"] = value; }
			public string strLabel { get => Get<string>("strLabel"); set => this["strLabel"] = value; }
			public string guidProp { get => Get<string>("guidProp"); set => this["guidProp"] = value; }
			public int nFlags { get => Get<int>("nFlags"); set => this["nFlags"] = value; }
			public bool bOriginal { get => Get<bool>("bOriginal"); set => this["bOriginal"] = value; }
			public int extValCount { get => Get<int>("extValCount"); set => this["extValCount"] = value; }
			public bool extAddToPartName { get => Get<bool>("extAddToPartName"); set => this["extAddToPartName"] = value; }
		}

		public class PropNamesDataTable : TypedTable<PropNamesRow>
		{
			/// <summary>
			/// The key is the pair idProp, idLang: one name per property per language.
			/// FindByidPropidLang takes the two in that order.
			/// </summary>
			public PropNamesDataTable() : base("PropNames", new[] { "idProp", "idLang" }, "idProp", typeof(int), "idLang", typeof(int), "strName", typeof(string))
			{
			}

			/// <summary>
			/// Takes the parent rows but stores only their ids, and both parents must already be in
			/// their tables for the relations to accept the row.
			/// </summary>
			public PropNamesRow AddPropNamesRow(PropDefRow parentPropDef, LangDefRow parentLangDef, string strName) => AddRow(parentPropDef.idProp, parentLangDef.idLang, strName);

			public PropNamesRow FindByidPropidLang(int idProp, int idLang) => Find(idProp, idLang);
		}

		public class PropNamesRow : TypedRow
		{
			public PropNamesRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int idProp { get => Get<int>("idProp"); set => this["idProp"] = value; }
			public int idLang { get => Get<int>("idLang"); set => this["idLang"] = value; }
			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
		}

		/// <summary>A variant: the part to write, its source path, its configuration (or iPart member) and the path it was written to.</summary>
		public class VarDefDataTable : TypedTable<VarDefRow>
		{
			public VarDefDataTable() : base("VarDef", new[] { "idVar" }, "idVar", typeof(int), "strPriority", typeof(string), "guidPart", typeof(string),
				"strPath", typeof(string), "strConfiguration", typeof(string), "strOutputPath", typeof(string))
			{
			}

			/// <summary>
			/// idVar comes from the caller, not from the table, so the caller keeps the ids unique
			/// across all variants.
			/// </summary>
			public VarDefRow AddVarDefRow(int idVar, string strPriority, string guidPart, string strPath, string strConfiguration, string strOutputPath) =>
				AddRow(idVar, strPriority, guidPart, strPath, strConfiguration, strOutputPath);

			public VarDefRow FindByidVar(int idVar) => Find(idVar);
		}

		public class VarDefRow : TypedRow
		{
			public VarDefRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int idVar { get => Get<int>("idVar"); set => this["idVar"] = value; }
			public string strPriority { get => Get<string>("strPriority"); set => this["strPriority"] = value; }
			public string guidPart { get => Get<string>("guidPart"); set => this["guidPart"] = value; }
			public string strPath { get => Get<string>("strPath"); set => this["strPath"] = value; }
			public string strConfiguration { get => Get<string>("strConfiguration"); set => this["strConfiguration"] = value; }
			public string strOutputPath { get => Get<string>("strOutputPath"); set => this["strOutputPath"] = value; }
		}

		public class VarNamesDataTable : TypedTable<VarNamesRow>
		{
			/// <summary>
			/// One row per variant and language, keyed in that order, holding the folder, file and
			/// name in that language.
			/// </summary>
			public VarNamesDataTable() : base("VarNames", new[] { "idVar", "idLang" }, "idVar", typeof(int), "idLang", typeof(int),
				"strFolder", typeof(string), "strFile", typeof(string), "strName", typeof(string))
			{
			}

			public VarNamesRow AddVarNamesRow(VarDefRow parentVarDef, LangDefRow parentLangDef, string strFolder, string strFile, string strName) =>
				AddRow(parentVarDef.idVar, parentLangDef.idLang, strFolder, strFile, strName);

			public VarNamesRow FindByidVaridLang(int idVar, int idLang) => Find(idVar, idLang);
		}

		/// <summary>
		/// Only the text columns have properties; the key cells idVar and idLang are read through
		/// the indexer.
		/// </summary>
		public class VarNamesRow : TypedRow
		{
			public VarNamesRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strFolder { get => Get<string>("strFolder"); set => this["strFolder"] = value; }
			public string strFile { get => Get<string>("strFile"); set => this["strFile"] = value; }
			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
		}

		public class PropValsDataTable : TypedTable<PropValsRow>
		{
			/// <summary>
			/// One value per property per variant, so with two properties and three variants a full
			/// table has six rows.
			/// </summary>
			public PropValsDataTable() : base("PropVals", new[] { "idProp", "idVar" }, "idProp", typeof(int), "idVar", typeof(int), "strVal", typeof(string))
			{
			}

			public PropValsRow AddPropValsRow(PropDefRow parentPropDef, VarDefRow parentVarDef, string strVal) => AddRow(parentPropDef.idProp, parentVarDef.idVar, strVal);

			public PropValsRow FindByidPropidVar(int idProp, int idVar) => Find(idProp, idVar);
		}

		public class PropValsRow : TypedRow
		{
			public PropValsRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strVal { get => Get<string>("strVal"); set => this["strVal"] = value; }
		}

		/// <summary>Feature data of the parts (fastener class, piping coordinate-system pairs) by property class.</summary>
		public class FeatPropsDataTable : TypedTable<FeatPropsRow>
		{
			/// <summary>
			/// Keyed by property class and feature number, not by idProp, so no relation ties it to
			/// PropDef.
			/// </summary>
			public FeatPropsDataTable() : base("FeatProps", new[] { "idPropClass", "idFeatProp" }, "idPropClass", typeof(int), "idFeatProp", typeof(int), "strVal", typeof(string))
			{
			}

			public FeatPropsRow AddFeatPropsRow(int idPropClass, int idFeatProp, string strVal) => AddRow(idPropClass, idFeatProp, strVal);

			public FeatPropsRow FindByidPropClassidFeatProp(int idPropClass, int idFeatProp) => Find(idPropClass, idFeatProp);
		}

		public class FeatPropsRow : TypedRow
		{
			public FeatPropsRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strVal { get => Get<string>("strVal"); set => this["strVal"] = value; }
		}

		/// <summary>The values an extended property takes, with their norm codes.</summary>
		public class ExtPropValsDataTable : TypedTable<ExtPropValsRow>
		{
			/// <summary>
			/// Keyed by property and value number, so one extended property can list many values,
			/// each with its own norm code.
			/// </summary>
			public ExtPropValsDataTable() : base("ExtPropVals", new[] { "idProp", "idVal" }, "idProp", typeof(int), "idVal", typeof(int),
				"strValue", typeof(string), "strNormCode", typeof(string))
			{
			}

			public ExtPropValsRow AddExtPropValsRow(PropDefRow parentPropDef, int idVal, string strValue, string strNormCode) => AddRow(parentPropDef.idProp, idVal, strValue, strNormCode);

			public ExtPropValsRow FindByidPropidVal(int idProp, int idVal) => Find(idProp, idVal);
		}

		public class ExtPropValsRow : TypedRow
		{
			public ExtPropValsRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strValue { get => Get<string>("strValue"); set => this["strValue"] = value; }
			public string strNormCode { get => Get<string>("strNormCode"); set => this["strNormCode"] = value; }
		}

		/// <summary>Per language and source file: the original part name and the pattern of the extended part names.</summary>
		public class ExtVarNamesDataTable : TypedTable<ExtVarNamesRow>
		{
			/// <summary>
			/// Keyed by language and original file name. Only idLang is tied to LangDef, so the
			/// file name is checked against no other table.
			/// </summary>
			public ExtVarNamesDataTable() : base("ExtVarNames", new[] { "idLang", "strOrigFileName" }, "idLang", typeof(int), "strOrigFileName", typeof(string),
				"strOldPartName", typeof(string), "strNewPartNamePattern", typeof(string))
			{
			}

			public ExtVarNamesRow AddExtVarNamesRow(LangDefRow parentLangDef, string strOrigFileName, string strOldPartName, string strNewPartNamePattern) =>
				AddRow(parentLangDef.idLang, strOrigFileName, strOldPartName, strNewPartNamePattern);

			/// <summary>
			/// The key values are passed in key order: the int language id first, then the file
			/// name.
			/// </summary>
			public ExtVarNamesRow FindByidLangstrOrigFileName(int idLang, string strOrigFileName) => Find(idLang, strOrigFileName);
		}

		public class ExtVarNamesRow : TypedRow
		{
			public ExtVarNamesRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strOrigFileName { get => Get<string>("strOrigFileName"); set => this["strOrigFileName"] = value; }
			public string strOldPartName { get => Get<string>("strOldPartName"); set => this["strOldPartName"] = value; }
			public string strNewPartNamePattern { get => Get<string>("strNewPartNamePattern"); set => this["strNewPartNamePattern"] = value; }
		}

		/// <summary>The input source's values per variant: one column per source field (sheet column, family variable) besides idVar.</summary>
		public class InputMapDataTable : TypedTable<InputMapRow>
		{
			/// <summary>
			/// Only idVar is declared here; the per-source columns that the summary describes are
			/// added to the table at run time.
			/// </summary>
			public InputMapDataTable() : base("InputMap", new[] { "idVar" }, "idVar", typeof(int))
			{
			}

			public DataColumn idVarColumn => Columns["idVar"];

			/// <summary>
			/// The row it returns has whatever columns the table holds at that moment, so the
			/// source columns are added before rows are made.
			/// </summary>
			public InputMapRow NewInputMapRow() => (InputMapRow)NewRow();

			public InputMapRow FindByidVar(int idVar) => Find(idVar);
		}

		public class InputMapRow : TypedRow
		{
			public InputMapRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int idVar { get => Get<int>("idVar"); set => this["idVar"] = value; }
		}
	}

	/// <summary>The wizard's data in one language: header, properties and part values, as the grids show them.</summary>
	public class SingleLangEditSet : DataSet
	{
		/// <summary>
		/// These nested types share their names with MultiInfoSet's but are separate types. The
		/// header here has strCatBranch and strCatSpec but no extGenFilenames.
		/// </summary>
		public readonly HeaderDataTable Header = new HeaderDataTable();
		public readonly PropsDataTable Props = new PropsDataTable();
		public readonly PartValDataTable PartVal = new PartValDataTable();

		public SingleLangEditSet()
		{
			DataSetName = "SingleLangEditSet";
			// No relations are added, so rows in this set are not checked against each other.
			Tables.AddRange(new DataTable[] { Header, Props, PartVal });
		}

		public class HeaderDataTable : TypedTable<HeaderRow>
		{
			public HeaderDataTable() : base("Header", new string[0], "partVersion", typeof(string), "partDate", typeof(string), "strCatalog", typeof(string),
				"strNorm", typeof(string), "guidCat", typeof(string), "strVNC", typeof(string), "strCatBranch", typeof(string), "strCatSpec", typeof(string),
				"strPreviewCode", typeof(string))
			{
			}

			public HeaderRow AddHeaderRow(string partVersion, string partDate, string strCatalog, string strNorm, string guidCat, string strVNC, string strCatBranch,
				string strCatSpec, string strPreviewCode) =>
				AddRow(partVersion, partDate, strCatalog, strNorm, guidCat, strVNC, strCatBranch, strCatSpec, strPreviewCode);
		}

		public class HeaderRow : TypedRow
		{
			public HeaderRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string partVersion { get => Get<string>("partVersion"); set => this["partVersion"] = value; }
			public string partDate { get => Get<string>("partDate"); set => this["partDate"] = value; }
			public string strCatalog { get => Get<string>("strCatalog"); set => this["strCatalog"] = value; }
			public string strNorm { get => Get<string>("strNorm"); set => this["strNorm"] = value; }
			public string guidCat { get => Get<string>("guidCat"); set => this["guidCat"] = value; }
			public string strVNC { get => Get<string>("strVNC"); set => this["strVNC"] = value; }
			public string strCatBranch { get => Get<string>("strCatBranch"); set => this["strCatBranch"] = value; }
			public string strCatSpec { get => Get<string>("strCatSpec"); set => this["strCatSpec"] = value; }
			public string strPreviewCode { get => Get<string>("strPreviewCode"); set => this["strPreviewCode"] = value; }
		}

		/// <summary>The properties in this language; columns starting with "_" are hidden in the grids.</summary>
		public class PropsDataTable : TypedTable<PropsRow>
		{
			/// <summary>
			/// _nSort is a column without a property in PropsRow; it is reached through the
			/// indexer.
			/// </summary>
			public PropsDataTable() : base("Props", new[] { "_idProp" }, "_idProp", typeof(int), "_nPropClass", typeof(int), "strName", typeof(string),
				"strVariable", typeof(string), "strUnitClass", typeof(string), "strUnit", typeof(string), "_nSort", typeof(int), "_bOriginal", typeof(bool))
			{
			}

			public PropsRow AddPropsRow(int _idProp, int _nPropClass, string strName, string strVariable, string strUnitClass, string strUnit, int _nSort, bool _bOriginal) =>
				AddRow(_idProp, _nPropClass, strName, strVariable, strUnitClass, strUnit, _nSort, _bOriginal);

			public PropsRow FindBy_idProp(int _idProp) => Find(_idProp);
		}

		public class PropsRow : TypedRow
		{
			public PropsRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int _idProp { get => Get<int>("_idProp"); set => this["_idProp"] = value; }
			public int _nPropClass { get => Get<int>("_nPropClass"); set => this["_nPropClass"] = value; }
			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
			public string strVariable { get => Get<string>("strVariable"); set => this["strVariable"] = value; }
			public string strUnitClass { get => Get<string>("strUnitClass"); set => this["strUnitClass"] = value; }
			public string strUnit { get => Get<string>("strUnit"); set => this["strUnit"] = value; }
			public bool _bOriginal { get => Get<bool>("_bOriginal"); set => this["_bOriginal"] = value; }
		}

		/// <summary>One row per part; the property columns follow the first FIRST_PROP_COL columns. Empty cells are null.</summary>
		public class PartValDataTable : TypedTable<PartValRow>
		{
			/// <summary>
			/// Only the five fixed columns are declared here; the property columns are appended to
			/// the table afterwards.
			/// </summary>
			public PartValDataTable() : base("PartVal", new[] { "_idPart" }, new[] { "strSourceFilePath", "strFileName", "strPartName", "strPriority" }, "_idPart", typeof(int),
				"strSourceFilePath", typeof(string), "strFileName", typeof(string), "strPartName", typeof(string), "strPriority", typeof(string))
			{
			}

			public PartValRow AddPartValRow(int _idPart, string strSourceFilePath, string strFileName, string strPartName, string strPriority) =>
				AddRow(_idPart, strSourceFilePath, strFileName, strPartName, strPriority);

			/// <summary>
			/// Adds a row made with NewPartValRow and filled by the caller; unlike the other
			/// overload, it returns nothing.
			/// </summary>
			public void AddPartValRow(PartValRow row) => Rows.Add(row);

			public PartValRow NewPartValRow() => (PartValRow)NewRow();

			public PartValRow FindBy_idPart(int _idPart) => Find(_idPart);
		}

		public class PartValRow : TypedRow
		{
			public PartValRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int _idPart { get => Get<int>("_idPart"); set => this["_idPart"] = value; }
			/// <summary>
			/// These four getters use as string, so an empty cell (DBNull) reads as null instead of
			/// going through Get&lt;string&gt;. The Is...Null methods test the same cells.
			/// </summary>
			public string strSourceFilePath { get => this["strSourceFilePath"] as string; set => this["strSourceFilePath"] = value; }
			public string strFileName { get => this["strFileName"] as string; set => this["strFileName"] = value; }
			public string strPartName { get => this["strPartName"] as string; set => this["strPartName"] = value; }
			public string strPriority { get => this["strPriority"] as string; set => this["strPriority"] = value; }
			public bool IsstrSourceFilePathNull() => IsNull("strSourceFilePath");
			public bool IsstrFileNameNull() => IsNull("strFileName");
			public bool IsstrPartNameNull() => IsNull("strPartName");
			public bool IsstrPriorityNull() => IsNull("strPriority");
		}
	}

	/// <summary>The extension of existing parts: the template header, the extended properties with their values, and the new part names.</summary>
	public class ExtPropSet : DataSet
	{
		public readonly HeaderDataTable Header = new HeaderDataTable();
		public readonly PropsDataTable Props = new PropsDataTable();
		public readonly ExtPropValDataTable ExtPropVal = new ExtPropValDataTable();
		public readonly PartNamesDataTable PartNames = new PartNamesDataTable();

		public ExtPropSet()
		{
			DataSetName = "ExtPropSet";
			// Like SingleLangEditSet, this set has no relations, so a value or name row is not
			// checked against Props.
			Tables.AddRange(new DataTable[] { Header, Props, ExtPropVal, PartNames });
		}

		public class HeaderDataTable : TypedTable<HeaderRow>
		{
			/// <summary>
			/// Keyless like the other headers. Pattern and file-name flag are kept once here, while
			/// MultiInfoSet keeps them on LangDef and Header.
			/// </summary>
			public HeaderDataTable() : base("Header", new string[0], "guidCat", typeof(string), "partVersion", typeof(string), "strCommonPattern", typeof(string),
				"bGenFilenames", typeof(bool))
			{
			}

			public HeaderRow AddHeaderRow(string guidCat, string partVersion, string strCommonPattern, bool bGenFilenames) => AddRow(guidCat, partVersion, strCommonPattern, bGenFilenames);
		}

		public class HeaderRow : TypedRow
		{
			public HeaderRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string guidCat { get => Get<string>("guidCat"); set => this["guidCat"] = value; }
			public string partVersion { get => Get<string>("partVersion"); set => this["partVersion"] = value; }
			public string strCommonPattern { get => Get<string>("strCommonPattern"); set => this["strCommonPattern"] = value; }
			public bool bGenFilenames { get => Get<bool>("bGenFilenames"); set => this["bGenFilenames"] = value; }
		}

		public class PropsDataTable : TypedTable<PropsRow>
		{
			public PropsDataTable() : base("Props", new[] { "_idProp" }, "_idProp", typeof(int), "_nPropClass", typeof(int), "strName", typeof(string),
				"nExtValCount", typeof(int), "bAddToPartName", typeof(bool), "strVariable", typeof(string), "strUnitClass", typeof(string), "strUnit", typeof(string))
			{
			}

			/// <summary>
			/// Gives the count column itself, for code that works on the column rather than on a
			/// row.
			/// </summary>
			public DataColumn nExtValCountColumn => Columns["nExtValCount"];

			public PropsRow AddPropsRow(int _idProp, int _nPropClass, string strName, int nExtValCount, bool bAddToPartName, string strVariable, string strUnitClass, string strUnit) =>
				AddRow(_idProp, _nPropClass, strName, nExtValCount, bAddToPartName, strVariable, strUnitClass, strUnit);

			public PropsRow FindBy_idProp(int _idProp) => Find(_idProp);
		}

		public class PropsRow : TypedRow
		{
			public PropsRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int _idProp { get => Get<int>("_idProp"); set => this["_idProp"] = value; }
			public int _nPropClass { get => Get<int>("_nPropClass"); set => this["_nPropClass"] = value; }
			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
			public int nExtValCount { get => Get<int>("nExtValCount"); set => this["nExtValCount"] = value; }
			public bool bAddToPartName { get => Get<bool>("bAddToPartName"); set => this["bAddToPartName"] = value; }
			public string strVariable { get => Get<string>("strVariable"); set => this["strVariable"] = value; }
			public string strUnitClass { get => Get<string>("strUnitClass"); set => this["strUnitClass"] = value; }
			public string strUnit { get => Get<string>("strUnit"); set => this["strUnit"] = value; }
		}

		public class ExtPropValDataTable : TypedTable<ExtPropValRow>
		{
			/// <summary>
			/// Keyed by _idProp and _idVal. AddExtPropValRow takes the PropsRow and keeps only its
			/// _idProp.
			/// </summary>
			public ExtPropValDataTable() : base("ExtPropVal", new[] { "_idProp", "_idVal" }, "_idProp", typeof(int), "_idVal", typeof(int),
				"strValue", typeof(string), "strNormCode", typeof(string))
			{
			}

			public ExtPropValRow AddExtPropValRow(PropsRow parentProps, int _idVal, string strValue, string strNormCode) => AddRow(parentProps._idProp, _idVal, strValue, strNormCode);

			public ExtPropValRow FindBy_idProp_idVal(int _idProp, int _idVal) => Find(_idProp, _idVal);
		}

		public class ExtPropValRow : TypedRow
		{
			public ExtPropValRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strValue { get => Get<string>("strValue"); set => this["strValue"] = value; }
			public string strNormCode { get => Get<string>("strNormCode"); set => this["strNormCode"] = value; }
		}

		public class PartNamesDataTable : TypedTable<PartNamesRow>
		{
			/// <summary>
			/// Keyed only by the original file name; the matching ExtVarNames table in MultiInfoSet
			/// also has idLang in its key.
			/// </summary>
			public PartNamesDataTable() : base("PartNames", new[] { "_strOrigFileName" }, "_strOrigFileName", typeof(string), "strOldPartName", typeof(string),
				"strNewPartNamePattern", typeof(string))
			{
			}

			public PartNamesRow AddPartNamesRow(string _strOrigFileName, string strOldPartName, string strNewPartNamePattern) => AddRow(_strOrigFileName, strOldPartName, strNewPartNamePattern);

			public PartNamesRow FindBy_strOrigFileName(string _strOrigFileName) => Find(_strOrigFileName);
		}

		public class PartNamesRow : TypedRow
		{
			public PartNamesRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string _strOrigFileName { get => Get<string>("_strOrigFileName"); set => this["_strOrigFileName"] = value; }
			public string strOldPartName { get => Get<string>("strOldPartName"); set => this["strOldPartName"] = value; }
			public string strNewPartNamePattern { get => Get<string>("strNewPartNamePattern"); set => this["strNewPartNamePattern"] = value; }
		}
	}
}
