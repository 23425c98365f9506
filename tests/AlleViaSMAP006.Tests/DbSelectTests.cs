/*
 * Exercises the MySQL database selection control and the server picker dialog against the local
 * database server. The shared Settings are set to that server and to the smap account. The
 * MysqlSelect subclass exposes the protected grid and toolbar actions. The create test queues its
 * answers with UI.Answer before calling the action that opens the modal dialog. It drops the new
 * database in finally, so a failed assertion does not leave it on the server.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	/// <summary>The database selection of the MySQL path, against the MariaDB server of this machine.</summary>
	public class DbSelectTests
	{
		private const string Server = "127.0.0.1";

		/// <summary>The control with its toolbar actions and grid open to the test.</summary>
		private class MysqlSelect : MysqlDbSelect
		{
			public C1.Win.C1FlexGrid.C1FlexGrid Grid => flexDbs;
			public void New() => NewDatabase();
			public void Working() => SetWorkingDatabase();
			public void Delete() => DeleteDatabase();
			/// <summary>
			/// Reads column 0 of every grid row, fixed rows included; Pick selects the row whose
			/// text matches the name.
			/// </summary>
			public string[] Listed => Enumerable.Range(0, Grid.Rows.Count).Select(r => Convert.ToString(Grid[r, 0])).ToArray();
			public void Pick(string name) => Grid.Select(Array.IndexOf(Listed, name), 0);
		}

		/// <summary>
		/// xUnit makes a new instance for each test, so these static Settings are set again before
		/// every test.
		/// </summary>
		public DbSelectTests()
		{
			Settings.DBType = DBType.MySQL;
			Settings.DBServer = Server;
			Settings.GUIDServer = Server;
			Settings.DBServerUser = "smap";
			Settings.DBServerPwd = "smap";
		}

		[Fact]
		public void ListsCreatesAndDropsACatalogue()
		{
			// "t" plus 10 hex characters, 11 characters in all, so it cannot match an existing
			// catalogue.
			string name = "t" + Guid.NewGuid().ToString("N").Substring(0, 10);
			using (var form = new Form { Text = "Database", ClientSize = new System.Drawing.Size(420, 330) })
			{
				var sel = new MysqlSelect { Dock = DockStyle.Fill };
				form.Controls.Add(sel);
				form.Show();
				sel.SetUp(Server, DBType.MySQL, "", null);
				Application.DoEvents();
				Assert.DoesNotContain(name, sel.Listed);
				try
				{
					// Queued before New, because New opens a modal name dialog and does not return
					// until that dialog is answered.
					UI.Answer(f => { UI.Find(f, "txtDBName").Text = name; UI.Click(f, "OK"); });
					sel.New();
					Assert.Contains(name, sel.Listed);
					// The control puts "xsmp95_" in front of the entered name, so "t1a2b" becomes
					// "xsmp95_t1a2b". The administrative connection is switched to that database.
					Assert.Equal("xsmp95_" + name, sel.DBName);
					Assert.Equal("xsmp95_" + name, Administrative.Get_Connection().Database);
				}
				finally
				{
					if (sel.Listed.Contains(name))
					{
						sel.Pick(name);
						UI.Answer(f => UI.Click(f, "Yes"));
						sel.Delete();
					}
				}
				Assert.DoesNotContain(name, sel.Listed);
				// After the working database is deleted, DBName is empty.
				Assert.Equal("", sel.DBName);
			}
		}

		/// <summary>The server picker keeps the servers entered, for the next time it opens.</summary>
		[Fact]
		public void ServerPickerRemembersTheServersEntered()
		{
			// The second dialog is never shown, yet its combo must already list the server typed
			// into the first dialog before it closed.
			string server = "srv" + Guid.NewGuid().ToString("N").Substring(0, 6);
			using (var host = new Form())
			{
				using (var dlg = new frmDBSrv(host))
				{
					dlg.Show();
					UI.Find(dlg, "cmbServer").Text = server;
					dlg.Close();
				}
				using (var dlg = new frmDBSrv(host))
				{
					var combo = (ComboBox)UI.Find(dlg, "cmbServer");
					Assert.Contains(server, combo.Items.Cast<object>().Select(Convert.ToString));
				}
			}
		}
	}
}
