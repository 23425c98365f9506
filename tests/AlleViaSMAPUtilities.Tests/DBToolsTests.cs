/*
 * Registers one standard part through ImportStd and reads its GUID back from the file. It then
 * checks that DBTools finds the document by that GUID and version "1.0", and finds its category
 * both by ID and by branch.
 */
using AlleVia.Common.Streams;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Tools;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    [Collection("Settings")]
    public class DBToolsTests
    {
        /// <summary>
        /// The lookups the Part Editor and scripts make by part GUID and version, with their
        /// output parameters, and of the category by ID and branch.
        /// </summary>
        [Fact]
        public void StandardPartsAreFoundByGuidAndVersion()
        {
            using (Catalogue c = new Catalogue())
            {
                string m6 = c.StdPart(@"Screws/screw m6.par", @"Fasteners\Screws", "Screw M6", "6 mm");
                Assert.Empty(Catalogue.ImportStd(c.Folder));
                SMAPInfo si = new SMAPInfo();
                si.Read(m6);
                string guid = si.ss.SD.guidPart;

                StdDocument doc = DBTools.GetStdDocByGuidVer(guid, "1.0");
                Assert.Equal(m6, doc.FilePath);
                string name = "", file = "", branch = "";
                Assert.True(DBTools.GetSTDDocPropsByGuidVer(guid, "1.0", ref name, ref file, ref branch));
                Assert.Equal(new[] { doc.PartName, m6, @"Fasteners\Screws" }, new[] { name, file, branch });
                // A GUID that was never registered gives null rather than throwing.
                Assert.Null(DBTools.GetStdDocByGuidVer("0123456789abcdef0123456789abcdef", "1.0"));

                string catGuid = DBTools.GetCatGuidByID(doc.ID_Cat);
                // The GUID found by the document's category ID must be non-empty and equal the one
                // found by branch, which ties the document to the path it was imported under.
                Assert.NotEqual("", catGuid);
                Assert.Equal(catGuid, DBTools.GetCatGuidByBranch(@"Fasteners\Screws"));
            }
        }
    }
}
