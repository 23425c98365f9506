/*
 * Tests DocumentListView and PropertyListView bound to reports of a catalogue, and BaseView
 * through DocsView, which fills one row per document. The first test shows the Thread values of
 * two screws through a DocGroupReport limited to Thread. It then binds the values of the first
 * visible document to a property list. The second test checks that the view's selection properties
 * agree with one another and that each document type gets its own style.
 */
using System;
using System.Collections;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using C1.Win.C1FlexGrid;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	/// <summary>The document and property grids over the reports of a catalogue on MariaDB.</summary>
	public class GridTests
	{
		/// <summary>
		/// Reads the named column from the first row below the fixed rows to the last row: with 1
		/// fixed row and 2 documents, rows 1 and 2.
		/// </summary>
		private static string[] Column(ReportGrid g, string name) =>
			Enumerable.Range(g.Rows.Fixed, g.Rows.Count - g.Rows.Fixed).Select(r => Convert.ToString(g[r, name])).ToArray();

		[Fact]
		public void ShowACategorysDocumentsAndTheirValues()
		{
			using (var c = new Catalogue())
			using (var form = new Form { ClientSize = new System.Drawing.Size(500, 300) })
			{
				Category screws = c.Part(@"Fasteners\Screws", "Screw M8", "Thread", "M8");
				c.Part(@"Fasteners\Screws", "Screw M10", "Thread", "M10");
				var cat = new Category();
				cat.DB_Load(screws.ID);
				// Single throws unless exactly one cached property is named Thread.
				I_Property thread = DBCache.Properties.Cast<DictionaryEntry>().Select(e => (I_Property)e.Value).Single(p => p.Name == "Thread");

				var docs = new DocGroupReport();
				docs.Pfilter.Add(thread.ID);
				docs.DataSource = cat;
				var list = new DocumentListView { Dock = DockStyle.Fill };
				form.Controls.Add(list);
				form.Show();
				list.DataSource_NEW = docs;
				Application.DoEvents();
				// The column name is built from the property ID; its caption shows the property
				// name.
				string col = BasePropReport.GetDisplayColName(thread.ID);
				Assert.Equal("Thread", list.Cols[col].Caption);
				Assert.True(list.Cols[col].Visible);
				Assert.Equal(new[] { "M10", "M8" }, Column(list, col).OrderBy(v => v));
				Assert.Equal(2, list.GetCount());

				// The first visible ID looks up its document in the category, and that document
				// becomes the DataSource of the values report.
				var vals = new DocValsReport { DataSource = (AlleVia.SMAP.Document.Document)cat[list.GetVisibleIDs()[0]] };
				var props = new PropertyListView { Dock = DockStyle.Fill };
				list.Visible = false;
				form.Controls.Add(props);
				props.DataSource_NEW = vals;
				Application.DoEvents();
				Assert.Contains("Thread", Column(props, "Name"));
			}
		}

		/// <summary>The document grid as a view fills it: one row per document, the document in the row's UserData.</summary>
		private class DocsView : BaseView
		{
			/// <summary>
			/// The documents to list; they must be set before the view fills.
			/// </summary>
			public DBDocArray Docs;

			/// <summary>
			/// Adds one row for each document in Docs. The row's UserData holds the document, it
			/// gets the Link style and shows the part name in the Document column. Each document is
			/// also added to documents, which DocumentList reads.
			/// </summary>
			protected override void FillProjectBody()
			{
				foreach (DictionaryEntry e in Docs)
				{
					var d = (DBDocument)e.Value;
					Row r = Rows.Add();
					r.UserData = d;
					r.Style = GetPowerStyle(DBDocument.PowerInformation.DocumentTypes.Link, false, false);
					this[r.Index, (int)FixViewColumn.Document] = d.PartName;
					documents.Add(d);
				}
			}

			/// <summary>
			/// Left empty; this view is filled only from Docs.
			/// </summary>
			protected override void FillProjectBody(Project pProject) { }
		}

		[Fact]
		public void DocumentGridListsTheDocumentsAndStylesThemByType()
		{
			using (var c = new Catalogue())
			using (var form = new Form())
			{
				Category screws = c.Part(@"Fasteners\Screws", "Screw M8");
				var cat = new Category();
				cat.DB_Load(screws.ID);
				var view = new DocsView { Dock = DockStyle.Fill, Docs = cat };
				form.Controls.Add(view);
				form.Show();
				DBDocument doc = cat.DocbyID.Values.Cast<DBDocument>().Single();
				view.Document = doc;
				// Index 0 selects the only row; SelectedDocument, SelectedDocID and
				// DocumentList[0] must all give that same document.
				view.SelectedListIndex = 0;
				Assert.Same(doc, view.SelectedDocument);
				Assert.Equal(doc.ID, view.SelectedDocID);
				Assert.Same(view.SelectedDocument, view.DocumentList[0]);
				Assert.True(view.DocumentList.Contains(view.SelectedDocument));

				// A RefDraft is shown in italics, a Link with the first flag set in bold, and an
				// out-of-date Connection underlined.
				Assert.True(view.GetPowerStyle(DBDocument.PowerInformation.DocumentTypes.RefDraft, false, false).Font.Italic);
				Assert.True(view.GetPowerStyle(DBDocument.PowerInformation.DocumentTypes.Link, true, false).Font.Bold);
				Assert.True(view.GetOutOfDateStyle(DBDocument.PowerInformation.DocumentTypes.Connection).Font.Underline);
			}
		}
	}
}
