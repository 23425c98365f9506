/*
 * Drives the CatViewer and catBookmark tree controls on a shown form over a catalogue with two
 * categories under Fasteners. Each test adds parts through Catalogue.Part, loads the category
 * dictionary with DB_Load and passes it to the controls through a CatDictReport. The viewer tests
 * attach the report to the viewer before giving the report its DataSource. The bookmark test
 * writes a bookmark file with one control and reads it back with a second one.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	/// <summary>The category tree and the bookmark tree over a catalogue on MariaDB with two categories.</summary>
	public class CatViewerTests
	{
		/// <summary>
		/// The node texts are sorted, so the assertions do not depend on the order the tree adds
		/// its nodes.
		/// </summary>
		private static string[] Texts(TreeNodeCollection nodes) => nodes.Cast<TreeNode>().Select(n => n.Text).OrderBy(t => t).ToArray();

		[Fact]
		public void ShowsTheCategoryTreeAndSelectsByID()
		{
			using (var c = new Catalogue())
			using (var form = new Form())
			{
				Category screws = c.Part(@"Fasteners\Screws", "Screw M8");
				c.Part(@"Fasteners\Nuts", "Nut M8");
				var cats = new CatDict();
				cats.DB_Load();
				var report = new CatDictReport();
				var viewer = new CatViewer { Dock = DockStyle.Fill };
				form.Controls.Add(viewer);
				form.Show();
				viewer.Datasource_NEW = report;
				report.DataSource = cats;

				Assert.Equal(new[] { "Fasteners" }, Texts(viewer.Nodes));
				Assert.Equal(new[] { "Nuts", "Screws" }, Texts(viewer.Nodes[0].Nodes));
				// SelectedID takes the category's database ID and selects the matching node;
				// SelectedBranchVer then gives the full backslash path of that branch.
				viewer.SelectedID = screws.ID;
				Assert.Equal("Screws", viewer.SelectedNode.Text);
				Assert.Equal(@"Fasteners\Screws", viewer.SelectedBranchVer.Branch);
			}
		}

		[Fact]
		public void BookmarksAreSavedAndLoaded()
		{
			// A fresh file name for each run, so a file left by an earlier run cannot be loaded;
			// the file is deleted from FileServer's temp directory at the end.
			string file = "bmk" + Guid.NewGuid().ToString("N") + ".xml";
			using (var c = new Catalogue())
			using (var form = new Form())
			{
				c.Part(@"Fasteners\Screws", "Screw M8");
				c.Part(@"Fasteners\Nuts", "Nut M8");
				var cats = new CatDict();
				cats.DB_Load();
				var report = new CatDictReport { DataSource = cats };
				var marks = new catBookmark { BookmarkFile = file, Datasource_NEW = report };
				form.Controls.Add(marks);
				form.Show();
				// CanBookmark is true for a branch that is not bookmarked yet; after the file is
				// read back it is false for Screws and still true for Nuts.
				Assert.True(marks.CanBookmark(@"Fasteners\Screws"));
				marks.AddBookmark(@"Fasteners\Screws");
				// A bookmark node shows only the last segment of its branch, "Screws" for
				// "Fasteners\Screws".
				Assert.Equal(new[] { "Screws" }, Texts(marks.Nodes));
				marks.SaveBmkFile();

				var again = new catBookmark { BookmarkFile = file, Datasource_NEW = report };
				form.Controls.Add(again);
				// The report already has its DataSource, so Rebind is called to fill the newly
				// added control from the saved file.
				report.Rebind();
				Assert.Equal(new[] { "Screws" }, Texts(again.Nodes));
				Assert.False(again.CanBookmark(@"Fasteners\Screws"));
				Assert.True(again.CanBookmark(@"Fasteners\Nuts"));
			}
			File.Delete(FileServer.BuildPath(FileServer.GetTempDirectory(), file));
		}

		/// <summary>A selection made while the viewer is hidden is applied, and announced, when it is shown.</summary>
		[Fact]
		public void AppliesASelectionMadeWhileHiddenWhenShown()
		{
			using (var c = new Catalogue())
			using (var form = new Form())
			{
				Category screws = c.Part(@"Fasteners\Screws", "Screw M8");
				var cats = new CatDict();
				cats.DB_Load();
				var report = new CatDictReport();
				var viewer = new CatViewer { Dock = DockStyle.Fill };
				form.Controls.Add(viewer);
				form.Show();
				viewer.Datasource_NEW = report;
				report.DataSource = cats;
				int changes = 0;
				viewer.SelectedIDChanged += (s, e) => changes++;

				// While the viewer is hidden, setting SelectedID raises no SelectedIDChanged.
				// Showing it again applies the ID and raises the event exactly once.
				viewer.Visible = false;
				viewer.SelectedID = screws.ID;
				Assert.Equal(0, changes);
				viewer.Visible = true;
				Assert.Equal(screws.ID, viewer.SelectedID);
				Assert.Equal(1, changes);
			}
		}
	}
}
