/*
 * Groups four typed tables under one DataSet: file properties, characteristics, and fastener and
 * piping items that share one generic base. Each table passes TypedTable its name, the key column
 * _idProp, and then name and type pairs for its columns. The typed Add methods pass their values
 * in that same column order. Row classes reach the columns by name through Get and the indexer.
 */
using System.Data;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.PartEditor
{
	/// <summary>The Part Editor's grids: file properties, characteristics, fastener and piping items; columns starting with "_" are hidden.</summary>
	public class EditDataSet : DataSet
	{
		/// <summary>
		/// The readonly fields are the same table objects added to Tables below, so code can reach
		/// them either way.
		/// </summary>
		public readonly FilePropsDataTable FileProps = new FilePropsDataTable();
		public readonly CharsDataTable Chars = new CharsDataTable();
		public readonly BCDataTable BC = new BCDataTable();
		public readonly PipingDataTable Piping = new PipingDataTable();

		public EditDataSet()
		{
			DataSetName = "EditDataSet";
			// The order of AddRange sets the order of the tables in Tables.
			Tables.AddRange(new DataTable[] { FileProps, Chars, BC, Piping });
		}

		public class FilePropsDataTable : TypedTable<FilePropsRow>
		{
			/// <summary>
			/// AddFilePropsRow's arguments must follow this column order.
			/// </summary>
			public FilePropsDataTable() : base("FileProps", new[] { "_idProp" }, "_idProp", typeof(int), "_nPropClass", typeof(int), "strName", typeof(string),
				"strValue", typeof(string), "_nSort", typeof(int))
			{
			}

			public FilePropsRow AddFilePropsRow(int _idProp, int _nPropClass, string strName, string strValue, int _nSort) => AddRow(_idProp, _nPropClass, strName, strValue, _nSort);

			public void AddFilePropsRow(FilePropsRow row) => Rows.Add(row);

			/// <summary>
			/// The new row stays detached until AddFilePropsRow(row) adds it.
			/// </summary>
			public FilePropsRow NewFilePropsRow() => (FilePropsRow)NewRow();

			public FilePropsRow FindBy_idProp(int _idProp) => Find(_idProp);
		}

		public class FilePropsRow : TypedRow
		{
			/// <summary>
			/// The table creates its rows through a DataRowBuilder, which is why each row class
			/// exposes this constructor.
			/// </summary>
			public FilePropsRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int _idProp { get => Get<int>("_idProp"); set => this["_idProp"] = value; }
			public int _nPropClass { get => Get<int>("_nPropClass"); set => this["_nPropClass"] = value; }
			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
			public string strValue { get => Get<string>("strValue"); set => this["strValue"] = value; }
			public int _nSort { get => Get<int>("_nSort"); set => this["_nSort"] = value; }
		}

		/// <summary>A characteristic: constant value or variable, unit, whether it is a default one; _nPropClass -1 marks an invalid item.</summary>
		public class CharsDataTable : TypedTable<CharsRow>
		{
			/// <summary>
			/// The table has ten columns, and AddCharsRow passes its ten arguments in this order.
			/// </summary>
			public CharsDataTable() : base("Chars", new[] { "_idProp" }, "_idProp", typeof(int), "_nPropClass", typeof(int), "strName", typeof(string),
				"strConst", typeof(bool), "strValueVariable", typeof(string), "strUnitClass", typeof(string), "strUnit", typeof(string), "strDefault", typeof(bool),
				"_nSort", typeof(int), "_nEdited", typeof(int))
			{
			}

			public CharsRow AddCharsRow(int _idProp, int _nPropClass, string strName, bool strConst, string strValueVariable, string strUnitClass, string strUnit,
				bool strDefault, int _nSort, int _nEdited) =>
				AddRow(_idProp, _nPropClass, strName, strConst, strValueVariable, strUnitClass, strUnit, strDefault, _nSort, _nEdited);

			public CharsRow FindBy_idProp(int _idProp) => Find(_idProp);
		}

		/// <summary>
		/// CharsRow wraps seven of the ten columns; _idProp, _nSort and _nEdited are reached
		/// through the indexer.
		/// </summary>
		public class CharsRow : TypedRow
		{
			public CharsRow(DataRowBuilder builder) : base(builder)
			{
			}

			public int _nPropClass { get => Get<int>("_nPropClass"); set => this["_nPropClass"] = value; }
			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
			public bool strConst { get => Get<bool>("strConst"); set => this["strConst"] = value; }
			public string strValueVariable { get => Get<string>("strValueVariable"); set => this["strValueVariable"] = value; }
			public string strUnitClass { get => Get<string>("strUnitClass"); set => this["strUnitClass"] = value; }
			public string strUnit { get => Get<string>("strUnit"); set => this["strUnit"] = value; }
			public bool strDefault { get => Get<bool>("strDefault"); set => this["strDefault"] = value; }
		}

		/// <summary>The fastener or piping items of a part.</summary>
		public abstract class ItemDataTable<TRow> : TypedTable<TRow> where TRow : ItemRow
		{
			/// <summary>
			/// The fastener and piping tables share these five columns and the _idProp key,
			/// differing only in table name and row type.
			/// </summary>
			protected ItemDataTable(string name) : base(name, new[] { "_idProp" }, "_idProp", typeof(int), "strName", typeof(string), "strValue", typeof(string),
				"strUnitClass", typeof(string), "strUnit", typeof(string))
			{
			}

			public TRow FindBy_idProp(int _idProp) => Find(_idProp);
		}

		public class BCDataTable : ItemDataTable<BCRow>
		{
			public BCDataTable() : base("BC")
			{
			}

			/// <summary>
			/// The arguments follow the column order of ItemDataTable: key, name, value, unit
			/// class, unit.
			/// </summary>
			public BCRow AddBCRow(int _idProp, string strName, string strValue, string strUnitClass, string strUnit) => AddRow(_idProp, strName, strValue, strUnitClass, strUnit);
		}

		public class PipingDataTable : ItemDataTable<PipingRow>
		{
			public PipingDataTable() : base("Piping")
			{
			}

			public PipingRow AddPipingRow(int _idProp, string strName, string strValue, string strUnitClass, string strUnit) => AddRow(_idProp, strName, strValue, strUnitClass, strUnit);
		}

		/// <summary>
		/// BCRow and PipingRow add nothing beyond this class; the subtypes only tell the rows of
		/// the two tables apart.
		/// </summary>
		public class ItemRow : TypedRow
		{
			public ItemRow(DataRowBuilder builder) : base(builder)
			{
			}

			public string strName { get => Get<string>("strName"); set => this["strName"] = value; }
			public string strValue { get => Get<string>("strValue"); set => this["strValue"] = value; }
			public string strUnitClass { get => Get<string>("strUnitClass"); set => this["strUnitClass"] = value; }
			public string strUnit { get => Get<string>("strUnit"); set => this["strUnit"] = value; }
		}

		public class BCRow : ItemRow
		{
			public BCRow(DataRowBuilder builder) : base(builder)
			{
			}
		}

		public class PipingRow : ItemRow
		{
			public PipingRow(DataRowBuilder builder) : base(builder)
			{
			}
		}
	}
}
