/*
 * Typed DataSets built on TypedTable and TypedRow. Each table is declared by its name, the columns
 * that Find looks rows up by, and then column name and type pairs; AddRow takes the values in that
 * column order. Row properties read through Get<T> and write through the row indexer. dsServer
 * holds three one-column lists, dsCatViewer two sets of node keys, VPMSet characteristics related
 * to their values, and PropertyHistory a history per property ordered by a running stamp.
 */
using System.Data;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.Controls
{
	/// <summary>The servers, Oracle ports and SIDs offered by the server dialogs (%TEMP%\_serverlist.dat).</summary>
	public class dsServer : DataSet
	{
		/// <summary>
		/// Server names location as its key column, while Ports and SIDS name none, so only
		/// locations are keyed.
		/// </summary>
		public readonly ServerDataTable Server = new ServerDataTable();
		public readonly PortsDataTable Ports = new PortsDataTable();
		public readonly SIDSDataTable SIDS = new SIDSDataTable();

		public dsServer()
		{
			// DataSetName becomes the root element name when the DataSet is written as XML.
			DataSetName = "dsServer";
			Tables.AddRange(new DataTable[] { Server, Ports, SIDS });
		}

		public class ServerDataTable : TypedTable<ServerRow>
		{
			public ServerDataTable() : base("Server", new[] { "location" }, "location", typeof(string)) { }
			public ServerRow AddServerRow(string location) => AddRow(location);
		}

		public class ServerRow : TypedRow
		{
			public ServerRow(DataRowBuilder builder) : base(builder) { }
			public string location { get => Get<string>("location"); set => this["location"] = value; }
		}

		public class PortsDataTable : TypedTable<PortsRow>
		{
			public PortsDataTable() : base("Ports", new string[0], "port", typeof(string)) { }
			public PortsRow AddPortsRow(string port) => AddRow(port);
		}

		public class PortsRow : TypedRow
		{
			public PortsRow(DataRowBuilder builder) : base(builder) { }
			public string port { get => Get<string>("port"); set => this["port"] = value; }
		}

		public class SIDSDataTable : TypedTable<SIDSRow>
		{
			public SIDSDataTable() : base("SIDS", new string[0], "sid", typeof(string)) { }
			public SIDSRow AddSIDSRow(string sid) => AddRow(sid);
		}

		public class SIDSRow : TypedRow
		{
			public SIDSRow(DataRowBuilder builder) : base(builder) { }
			public string sid { get => Get<string>("sid"); set => this["sid"] = value; }
		}
	}

	/// <summary>The expanded and the checked nodes of a category tree, by node key.</summary>
	public class dsCatViewer : DataSet
	{
		/// <summary>
		/// Both tables share one type and differ only by name; Path is the key, so a node key
		/// stands at most once in each table.
		/// </summary>
		public readonly PathDataTable Expands = new PathDataTable("Expands");
		public readonly PathDataTable Checks = new PathDataTable("Checks");

		public dsCatViewer()
		{
			DataSetName = "dsCatViewer";
			Tables.AddRange(new DataTable[] { Expands, Checks });
		}

		public class PathDataTable : TypedTable<PathRow>
		{
			public PathDataTable(string name) : base(name, new[] { "Path" }, "Path", typeof(string)) { }
			/// <summary>
			/// Both methods add to whichever table they are called on: AddChecksRow on Expands adds
			/// an expanded node.
			/// </summary>
			public PathRow AddExpandsRow(string path) => AddRow(path);
			public PathRow AddChecksRow(string path) => AddRow(path);
			public PathRow FindByPath(string path) => Find(path);
		}

		public class PathRow : TypedRow
		{
			public PathRow(DataRowBuilder builder) : base(builder) { }
			public string Path { get => Get<string>("Path"); set => this["Path"] = value; }
		}
	}

	/// <summary>
	/// The characteristics of a configurator (Charact, in the order they were added) and their
	/// distinct values (Value, keyed by characteristic and text).
	/// </summary>
	public class VPMSet : DataSet
	{
		public readonly CharactDataTable Charact = new CharactDataTable();
		public readonly ValueDataTable Value = new ValueDataTable();

		public VPMSet()
		{
			DataSetName = "VPMSet";
			Tables.AddRange(new DataTable[] { Charact, Value });
			// The relation ties each Value.IDCharact to a Charact.ID. By default it also adds a
			// unique constraint on Charact.ID and a foreign key on Value, so a value's
			// characteristic must be added first.
			Relations.Add("CharactValue", Charact.Columns["ID"], Value.Columns["IDCharact"]);
		}

		public class CharactDataTable : TypedTable<CharactRow>
		{
			public CharactDataTable() : base("Charact", new[] { "ID" }, "ID", typeof(int), "DispName", typeof(string), "DispUnit", typeof(string),
				"SelVal", typeof(string), "Collapsed", typeof(bool), "DisAllowCollapsed", typeof(bool), "OneAllowedVal", typeof(string),
				"VisibleFlag", typeof(int), "Ord", typeof(int))
			{
			}

			/// <summary>
			/// Ord is not a parameter: it takes the table's Count at the moment of adding. With
			/// Count as the number of rows, the first characteristic gets 0 and the third gets 2,
			/// which gives the order the characteristics were added in.
			/// </summary>
			public CharactRow AddCharactRow(int ID, string DispName, string DispUnit, string SelVal, bool Collapsed, bool DisAllowCollapsed,
				string OneAllowedVal, int VisibleFlag) => AddRow(ID, DispName, DispUnit, SelVal, Collapsed, DisAllowCollapsed, OneAllowedVal, VisibleFlag, Count);

			public CharactRow FindByID(int ID) => Find(ID);
			/// <summary>
			/// With the relation's default cascade on delete, removing a characteristic also
			/// deletes its value rows.
			/// </summary>
			public void RemoveCharactRow(CharactRow row) => Rows.Remove(row);
		}

		public class CharactRow : TypedRow
		{
			public CharactRow(DataRowBuilder builder) : base(builder) { }
			public int ID { get => Get<int>("ID"); set => this["ID"] = value; }
			public string DispName { get => Get<string>("DispName"); set => this["DispName"] = value; }
			public string DispUnit { get => Get<string>("DispUnit"); set => this["DispUnit"] = value; }
			public string SelVal { get => Get<string>("SelVal"); set => this["SelVal"] = value; }
			public bool Collapsed { get => Get<bool>("Collapsed"); set => this["Collapsed"] = value; }
			public bool DisAllowCollapsed { get => Get<bool>("DisAllowCollapsed"); set => this["DisAllowCollapsed"] = value; }
			public string OneAllowedVal { get => Get<string>("OneAllowedVal"); set => this["OneAllowedVal"] = value; }
			public int VisibleFlag { get => Get<int>("VisibleFlag"); set => this["VisibleFlag"] = value; }
			/// <summary>
			/// Read-only, because Ord is set only when the row is added.
			/// </summary>
			public int Ord => Get<int>("Ord");
			public ValueRow[] GetValueRowsByCharactValue() => System.Array.ConvertAll(GetChildRows("CharactValue"), r => (ValueRow)r);
		}

		public class ValueDataTable : TypedTable<ValueRow>
		{
			/// <summary>
			/// IDCharact and StrVal together are the key, so the same text may stand under several
			/// characteristics but only once under each. Example: a value of characteristic 7 that
			/// sorts like the characteristic with Ord 2 is stored with IDCharact 7 and OrdCharact
			/// 2.
			/// </summary>
			public ValueDataTable() : base("Value", new[] { "IDCharact", "StrVal" }, "IDCharact", typeof(int), "StrVal", typeof(string),
				"NumVal0", typeof(double), "NumVal1", typeof(double), "OrdCharact", typeof(int), "Allowed", typeof(bool))
			{
			}

			/// <summary>The first row gives the characteristic, the second its position in the sort.</summary>
			public ValueRow AddValueRow(CharactRow charact, string StrVal, double NumVal0, double NumVal1, CharactRow ordCharact, bool Allowed) =>
				AddRow(charact.ID, StrVal, NumVal0, NumVal1, ordCharact.Ord, Allowed);

			public ValueRow FindByIDCharactStrVal(int IDCharact, string StrVal) => Find(IDCharact, StrVal);
		}

		public class ValueRow : TypedRow
		{
			public ValueRow(DataRowBuilder builder) : base(builder) { }
			public int IDCharact { get => Get<int>("IDCharact"); set => this["IDCharact"] = value; }
			public string StrVal { get => Get<string>("StrVal"); set => this["StrVal"] = value; }
			public double NumVal0 { get => Get<double>("NumVal0"); set => this["NumVal0"] = value; }
			public double NumVal1 { get => Get<double>("NumVal1"); set => this["NumVal1"] = value; }
			public bool Allowed { get => Get<bool>("Allowed"); set => this["Allowed"] = value; }
			public CharactRow CharactRowByCharactValue => (CharactRow)GetParentRow("CharactValue");
		}
	}
}

namespace AlleVia.SMAP.Controls
{
	/// <summary>The values entered so far for each property (by name, type, unit class and unit), latest first.</summary>
	public class PropertyHistory : DataSet
	{
		public readonly ItemDataTable Item = new ItemDataTable();

		public PropertyHistory()
		{
			DataSetName = "PropertyHistory";
			Tables.Add(Item);
		}

		/// <summary>
		/// Example: name Len, type Dbl, unit class L and unit mm give the key "Len|Dbl|L|mm".
		/// </summary>
		private static string KeyOf(Base.PropertyKey pk) => string.Join("|", pk.Name, pk.SMAPType, pk.UnitClass, pk.Unit);

		/// <summary>The values of the key, latest first, or null when there are none.</summary>
		public string[] GetItems(Base.PropertyKey pk)
		{
			// Quotes in the key are doubled for the string literal of the Select filter, and Stamp
			// DESC puts the latest value first.
			DataRow[] rows = Item.Select("Key = '" + KeyOf(pk).Replace("'", "''") + "'", "Stamp DESC");
			// Null, not an empty array, when the key has no history.
			return rows.Length == 0 ? null : System.Array.ConvertAll(rows, r => (string)r["Value"]);
		}

		/// <summary>Puts the value at the top of the key's history.</summary>
		public void UpdateItems(Base.PropertyKey pk, string value)
		{
			// The maximum is taken over the whole table, not just this key, so each update gets a
			// stamp above every earlier one. On an empty table Compute gives DBNull, which is not
			// a long, so the first stamp is 1.
			object max = Item.Compute("max(Stamp)", null);
			// An existing key and value pair is reused, so entering a value again moves it to the
			// top instead of adding a duplicate. Example: a has stamp 1 and b has stamp 2;
			// entering a again gives it 3, and GetItems returns a, b.
			ItemRow row = Item.FindByKeyValue(KeyOf(pk), value) ?? Item.AddItemRow(KeyOf(pk), value);
			row.Stamp = (max is long m ? m : 0) + 1;
		}

		public class ItemDataTable : TypedTable<ItemRow>
		{
			/// <summary>
			/// Key and Value together are the key. AddItemRow does not fill Stamp, so UpdateItems
			/// sets it right after adding.
			/// </summary>
			public ItemDataTable() : base("Item", new[] { "Key", "Value" }, "Key", typeof(string), "Value", typeof(string), "Stamp", typeof(long)) { }
			public ItemRow AddItemRow(string key, string value) => AddRow(key, value);
			public ItemRow FindByKeyValue(string key, string value) => Find(key, value);
		}

		public class ItemRow : TypedRow
		{
			public ItemRow(DataRowBuilder builder) : base(builder) { }
			public long Stamp { get => Get<long>("Stamp"); set => this["Stamp"] = value; }
		}
	}
}
