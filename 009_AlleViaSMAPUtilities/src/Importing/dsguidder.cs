using System.Collections.Generic;
using System.Data;
using System.Linq;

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

		public class docSTDDataTable : DataTable
		{
			public docSTDDataTable()
			{
				TableName = "Table";
				Columns.Add("id_doc", typeof(int));
				Columns.Add("filepath", typeof(string));
				Columns.Add("origdoc", typeof(string));
				Columns.Add("aguid", typeof(string));
			}

			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) => new docSTDRow(builder);

			protected override System.Type GetRowType() => typeof(docSTDRow);

			public int Count => Rows.Count;

			public IEnumerator<docSTDRow> GetEnumerator() => Rows.Cast<docSTDRow>().GetEnumerator();
		}

		public class docSTDRow : DataRow
		{
			internal docSTDRow(DataRowBuilder rb) : base(rb) { }

			public int id_doc => (int)this["id_doc"];
			public string filepath => this["filepath"] as string;
			public string aguid => this["aguid"] as string;
		}
	}
}
