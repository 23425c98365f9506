using System.Collections.Generic;
using System.Data.SqlClient;

namespace AlleVia.SMAP.Base.DB
{
	/// <summary>
	/// Copies the rows of every table of one SQL Server catalogue into the same tables of another
	/// on the same server, reporting each table as it goes.
	/// </summary>
	public class DBMigration
	{
		public class Progress
		{
			public int Max { get; set; }
			public int Current { get; set; }
			public string Description { get; set; }
		}

		public delegate void ProgressChangedEventHandler(Progress progress);
		public event ProgressChangedEventHandler ProgressChanged;

		/// <summary>The target tables must exist; with no user name the Windows login is used.</summary>
		public void CopyTables(string sourceDb, string targetDb, string server, string user, string password)
		{
			var csb = new SqlConnectionStringBuilder { DataSource = server, InitialCatalog = sourceDb };
			if (string.IsNullOrEmpty(user))
				csb.IntegratedSecurity = true;
			else
			{
				csb.UserID = user;
				csb.Password = password;
			}
			using (var conn = new SqlConnection(csb.ConnectionString))
			{
				conn.Open();
				var tables = new List<string>();
				using (var cmd = new SqlCommand("select TABLE_NAME from INFORMATION_SCHEMA.TABLES where TABLE_TYPE = 'BASE TABLE'", conn))
				using (var r = cmd.ExecuteReader())
					while (r.Read())
						tables.Add(r.GetString(0));

				csb.InitialCatalog = targetDb;
				for (int i = 0; i < tables.Count; i++)
				{
					ProgressChanged?.Invoke(new Progress { Max = tables.Count, Current = i, Description = tables[i] });
					string name = "[" + tables[i].Replace("]", "]]") + "]";
					using (var cmd = new SqlCommand("select * from " + name, conn))
					using (var r = cmd.ExecuteReader())
					using (var bulk = new SqlBulkCopy(csb.ConnectionString, SqlBulkCopyOptions.KeepIdentity) { DestinationTableName = name })
						bulk.WriteToServer(r);
				}
				ProgressChanged?.Invoke(new Progress { Max = tables.Count, Current = tables.Count, Description = "" });
			}
		}
	}
}
