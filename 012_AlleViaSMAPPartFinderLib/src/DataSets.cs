/*
 * Two typed DataSets, each creating one typed table in a field and adding it to Tables in the
 * constructor. Each table passes TypedTable its name, its key column, and then a name and type
 * pair for each column. Rows read those columns by name through Get.
 */
using System.Data;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>The HTML, HTM or PDF file that describes a category, by category key (html.txt).</summary>
	public class HTMLcategorySetA : DataSet
	{
		public readonly HTMLcategoryDataTable HTMLcategory = new HTMLcategoryDataTable();

		public HTMLcategorySetA()
		{
			// DataSet XML reading and writing use DataSetName, not the class name.
			DataSetName = "HTMLcategorySet";
			Tables.Add(HTMLcategory);
		}

		public class HTMLcategoryDataTable : TypedTable<HTMLcategoryRow>
		{
			public HTMLcategoryDataTable() : base("HTMLcategory", new[] { "catKey" }, "catKey", typeof(string), "filePath", typeof(string)) { }
			public HTMLcategoryRow AddHTMLcategoryRow(string catKey, string filePath) => AddRow(catKey, filePath);
			/// <summary>
			/// Lookup by catKey, the key column given to the base.
			/// </summary>
			public HTMLcategoryRow FindBycatKey(string catKey) => Find(catKey);
		}

		public class HTMLcategoryRow : TypedRow
		{
			public HTMLcategoryRow(DataRowBuilder builder) : base(builder) { }
			public string filePath => Get<string>("filePath");
		}
	}

	/// <summary>The variable characteristics of a part with the values chosen for placing (EditVariant).</summary>
	public class EditVariantSet : DataSet
	{
		public readonly VarCharDataTable VarChar = new VarCharDataTable();

		public EditVariantSet()
		{
			DataSetName = "EditVariantSet";
			Tables.Add(VarChar);
		}

		public class VarCharDataTable : TypedTable<VarCharRow>
		{
			public VarCharDataTable() : base("VarChar", new[] { "ID" }, "ID", typeof(int), "strProp", typeof(string), "strVal", typeof(string), "strUnit", typeof(string)) { }
			/// <summary>
			/// Arguments go in column order: ID, strProp, strVal, strUnit.
			/// </summary>
			public VarCharRow AddVarCharRow(int ID, string strProp, string strVal, string strUnit) => AddRow(ID, strProp, strVal, strUnit);
		}

		public class VarCharRow : TypedRow
		{
			public VarCharRow(DataRowBuilder builder) : base(builder) { }
			public int ID => Get<int>("ID");
			public string strVal => Get<string>("strVal");
			public string strUnit => Get<string>("strUnit");
		}
	}
}
