/*
 * Drives the bulk edit panel of DocumentPropertyEditor on two screws whose custom Thread values
 * are M8 and M10. Each test looks up the ID of the Thread property in DBCache and limits the
 * DocGroupReport to that property through Pfilter. It then opens the editor and finds the grid and
 * the edit panel by their control names. It selects the whole Thread column below the fixed rows,
 * picks an operation, types the find and replacement texts and clicks btnCommit to apply them to
 * every selected cell.
 */
using System;
using System.Collections;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	/// <summary>The bulk edit of a report column in the document property editor, as a user drives it.</summary>
	public class EditReportControlTests
	{
		[Fact]
		public void FillsReplacesPrefixesAndSuffixesTheSelectedCells()
		{
			using (var c = new Catalogue())
			{
				Category screws = c.Part(@"Fasteners\Screws", "Screw M8", "Thread", "M8");
				c.Part(@"Fasteners\Screws", "Screw M10", "Thread", "M10");
				var cat = new Category();
				cat.DB_Load(screws.ID);
				// Catalogue.Part creates the Thread property from the custom name/value pair;
				// Single throws unless exactly one property has that name.
				int thread = DBCache.Properties.Cast<DictionaryEntry>().Select(e => (I_Property)e.Value).Single(p => p.Name == "Thread").ID;
				var docs = new DocGroupReport();
				docs.Pfilter.Add(thread);
				docs.DataSource = cat;
				using (var editor = new DocumentPropertyEditor { DataSource = docs })
				{
					editor.Show();
					Application.DoEvents();
					var grid = (DocumentListView)UI.Find(editor, "dlvList");
					Control erc = UI.Find(editor, "ercControls");
					// The grid column of a property is found by the display name built from its
					// ID.
					int col = grid.Cols[BasePropReport.GetDisplayColName(thread)].Index;
					// Selects from the first row below the fixed rows to the last row, in the
					// Thread column only.
					grid.Select(grid.Rows.Fixed, col, grid.Rows.Count - 1, col);
					// The two cell values are sorted, so the check does not depend on row order.
					Func<string[]> cells = () => Enumerable.Range(grid.Rows.Fixed, 2).Select(r => Convert.ToString(grid[r, col])).OrderBy(v => v).ToArray();
					Action<string, string, string> run = (op, find, what) =>
					{
						((Button)UI.Find(erc, op)).PerformClick();
						UI.Find(erc, "txtAction").Text = find;
						UI.Find(erc, "txtWhat").Text = what;
						((Button)UI.Find(erc, "btnCommit")).PerformClick();
					};

					// Fill ignores the find text and writes "M12" into both cells. Replace then
					// turns "12" into "16", giving "M16". A prefix "x" and a suffix "-A" give
					// "xM16-A".
					run("rbFill", "", "M12");
					Assert.Equal(new[] { "M12", "M12" }, cells());
					run("rbReplace", "12", "16");
					Assert.Equal(new[] { "M16", "M16" }, cells());
					run("rbInsertPrefix", "", "x");
					run("rbInsertSuffix", "", "-A");
					Assert.Equal(new[] { "xM16-A", "xM16-A" }, cells());
				}
			}
		}

		/// <summary>An edit of the column the grid is sorted by changes each record's own value.</summary>
		[Fact]
		public void EditsTheSortedColumnRecordByRecord()
		{
			using (var c = new Catalogue())
			{
				Category screws = c.Part(@"Fasteners\Screws", "Screw M8", "Thread", "M8");
				c.Part(@"Fasteners\Screws", "Screw M10", "Thread", "M10");
				var cat = new Category();
				cat.DB_Load(screws.ID);
				int thread = DBCache.Properties.Cast<DictionaryEntry>().Select(e => (I_Property)e.Value).Single(p => p.Name == "Thread").ID;
				var docs = new DocGroupReport();
				docs.Pfilter.Add(thread);
				docs.DataSource = cat;
				using (var editor = new DocumentPropertyEditor { DataSource = docs })
				{
					editor.Show();
					Application.DoEvents();
					var grid = (DocumentListView)UI.Find(editor, "dlvList");
					Control erc = UI.Find(editor, "ercControls");
					int col = grid.Cols[BasePropReport.GetDisplayColName(thread)].Index;
					// Sorted as text, "M10" comes before "M8", so the edit runs on the column the
					// grid is sorted by.
					grid.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, col);
					grid.Select(grid.Rows.Fixed, col, grid.Rows.Count - 1, col);
					((Button)UI.Find(erc, "rbInsertSuffix")).PerformClick();
					UI.Find(erc, "txtWhat").Text = "-A";
					((Button)UI.Find(erc, "btnCommit")).PerformClick();
					// Each record keeps its own value with the suffix added, "M10-A" and "M8-A",
					// so neither value was copied to the other row.
					Assert.Equal(new[] { "M10-A", "M8-A" }, Enumerable.Range(grid.Rows.Fixed, 2).Select(r => Convert.ToString(grid[r, col])).OrderBy(v => v).ToArray());
				}
			}
		}
	}
}
