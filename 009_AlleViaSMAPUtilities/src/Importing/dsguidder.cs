using System.Data;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.Utilities.Importing
{
	/// <summary>
	/// The standard documents whose GUIDs Guidator writes into their files. DBDoc.gd_FillDoc fills
	/// it with a plain DataAdapter.Fill, which loads the DataSet's table named "Table", so docSTD
	/// carries that name.
	/// </summary>
	public class dsguidder : DataSet
	{
		public readonly docSTDDataTable docSTD = new docSTDDataTable();

		public dsguidder()
		{
			Tables.Add(docSTD);
		}

		public class docSTDDataTable : TypedTable<docSTDRow>
		{
			public docSTDDataTable() : base("Table", new string[0], "id_doc", typeof(int), "filepath", typeof(string), "origdoc", typeof(string), "aguid", typeof(string))
			{
			}
		}

		public class docSTDRow : TypedRow
		{
			public docSTDRow(DataRowBuilder rb) : base(rb) { }

			public int id_doc => Get<int>("id_doc");
			public string filepath => this["filepath"] as string;
			public string aguid => this["aguid"] as string;
		}
	}
}
