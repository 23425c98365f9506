/*
 * Round-trips three kinds of saved settings through files named by SourceFileName: a query with
 * one clause, a bookmark list and a column layout, each saved by one instance and loaded by a
 * fresh one. The second test checks that a disposed BookmarkArray stops reacting when another
 * instance saves its file, and deletes that file afterwards.
 */
using System.IO;
using System.Linq;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using Xunit;

namespace AlleVia.SMAP.Document.Tests
{
    /// <summary>Query definitions, bookmarks and column layouts kept as XML files in the temporary folder.</summary>
    [Collection("Settings")]
    public class XmlTests
    {
        [Fact]
        public void QueryBookmarksAndColumnsComeBackFromXml()
        {
            using (Catalogue c = new Catalogue())
            {
                // The catalogue folder's name serves as the file key, so the .qry, .bmk and .str
                // files of different catalogues do not collide.
                string key = Path.GetFileName(c.Folder);
                DBDocument doc = new DBDocument(c.PartFile("shaft.par", "Material", "steel")) { PriorityID = 1 };
                doc.Synchronize();
                int material = DBCache.Properties.FindCustom("Material");

                CatListID cats = new CatListID();
                // The query's source is a category list with the single entry -2; Material must
                // then appear exactly once among the query's properties, as Single demands.
                cats.Add(-2);
                QueryReport_NEW q = new QueryReport_NEW { DataSource = cats, SourceFileName = key + ".qry" };
                ReportQuerySet.PropRow prop = q.DataSet.Prop.Cast<ReportQuerySet.PropRow>().Single(r => r.ID == material);
                // One clause under a new term compares Material with steel; the reloaded query
                // must give back the same value and property ID.
                q.DataSet.Clause.AddClauseRow(q.DataSet.Term.AddTermRow(false), prop, true, "=", "steel");
                q.SaveToFile();
                QueryReport_NEW q2 = new QueryReport_NEW { DataSource = cats, SourceFileName = key + ".qry" };
                q2.LoadFromFile();
                Assert.Equal("steel", q2.DataSet.Clause.Cast<ReportQuerySet.ClauseRow>().Single().StrVal);
                Assert.Equal(material, q2.DataSet.Clause.Cast<ReportQuerySet.ClauseRow>().Single().PropRow.ID);

                BookmarkArray bm = new BookmarkArray { SourceFileName = key + ".bmk" };
                // bm2 loads the file with no explicit save on bm, so AddBookmarks is expected to
                // write it.
                bm.AddBookmarks(new[] { doc });
                BookmarkArray bm2 = new BookmarkArray { SourceFileName = key + ".bmk" };
                bm2.LoadFile();
                Assert.Equal(doc.FilePath, bm2[doc.ID].FilePath);

                PropertyStorage ps = new PropertyStorage { SourceFileName = key + ".str" };
                ps.Load();
                // a file property, common to every category, is shown once it is ticked
                Assert.False(ps.GetPropList().Contains(material));
                ps.GetPropRow(material).Visible = true;
                // Store writes the ticked row, and a fresh storage must list Material after Load.
                ps.Store();
                PropertyStorage ps2 = new PropertyStorage { SourceFileName = key + ".str" };
                ps2.Load();
                Assert.True(ps2.GetPropList().Contains(material));
            }
        }

        /// <summary>A bookmark array that was disposed no longer reloads when another one saves the same file.</summary>
        [Fact]
        public void DisposedBookmarksNoLongerFollowSaves()
        {
            string name = System.Guid.NewGuid().ToString("N") + ".bmk";
            BookmarkArray saver = new BookmarkArray { SourceFileName = name };
            BookmarkArray gone = new BookmarkArray { SourceFileName = name };
            // reloads counts DataChange events on the disposed instance; any event after Dispose
            // fails the assertion.
            int reloads = 0;
            gone.DataChange += (s, e) => reloads++;
            gone.Dispose();
            try
            {
                // SaveFile writes into the system temporary folder, which the finally block cleans
                // up by the same name.
                saver.SaveFile(null, true);
                Assert.Equal(0, reloads);
            }
            finally
            {
                File.Delete(Path.Combine(Path.GetTempPath(), name));
            }
        }
    }
}
