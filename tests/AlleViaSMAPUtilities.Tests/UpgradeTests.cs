/*
 * Runs UpgradeCommand.PrepareData on parts given as in-memory lists. Its four loaders are
 * overridden, so no database is queried. PrepareData is expected to compare the application's
 * parts with the Quick DB's parts and fill the context's add, update, not-generated-update,
 * delete, same and invalid lists, plus the per-category lists. The three counts are then read back
 * twice, and the lists they follow depend on UpgradeType and UpdateGeneratedParts, which are set
 * only after PrepareData has run.
 */
using System.Collections.Generic;
using System.Linq;
using AlleVia.SMAP.Utilities.UpgradeCommandN;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    /// <summary>
    /// PrepareData's list building on parts given as lists (the application and Quick DB queries
    /// need SQL Server LocalDB, which cannot run here).
    /// </summary>
    public class UpgradeTests
    {
        /// <summary>
        /// Each loader returns the list stored on the instance. Both application loaders return
        /// App, so the all-parts view and the by-category view see the same parts.
        /// </summary>
        private class ListUpgrade : UpgradeCommand
        {
            public List<SimplePart> App, Quick;
            public List<string> Invalid;
            protected override List<SimplePart> LoadAppPartsAll() => App;
            protected override List<SimplePart> LoadAppPartsByCategory(UpgradeCommandContext context) => App;
            protected override List<SimplePart> LoadQuickDbParts(UpgradeCommandContext context) => Quick;
            protected override List<string> LoadQuickDbInvalidParts(UpgradeCommandContext context) => Invalid;
        }

        /// <summary>
        /// Builds a test part whose source file path comes from its guid. For example, P("b", 2)
        /// gives version 2, category c1, not generated, and file b.par.
        /// </summary>
        private static SimplePart P(string guid, int ver, string cat = "c1", bool generated = false) =>
            new SimplePart { Guid = guid, Version = ver, GuidCategory = cat, Generated = generated, SourceFilePath = guid + ".par" };

        private static string Guids(IEnumerable<SimplePart> parts) => string.Join(",", parts.Select(p => p.Guid));

        [Fact]
        public void PrepareDataSortsPartsIntoAddUpdateDeleteAndSame()
        {
            // The expected sorting is as follows. a is only in the application, so it is deleted.
            // b (1→2) and c (1→3) are newer in Quick DB, so they are updated; c is generated, so
            // only b is in the not-generated list. d is only in Quick DB, so it is added. e has
            // equal versions, so it is the same part, and it is also reported invalid.
            var up = new ListUpgrade
            {
                App = new List<SimplePart> { P("a", 1), P("b", 1), P("c", 1, generated: true), P("e", 2) },
                Quick = new List<SimplePart> { P("b", 2), P("c", 3), P("d", 1, "c2"), P("e", 2) },
                Invalid = new List<string> { "e" }
            };
            var ctx = new UpgradeCommandContext { MdfFilePath = "QuickDB_V20_1.mdf" };
            up.PrepareData(ctx);

            Assert.Equal("d", Guids(ctx.AddPartList));
            Assert.Equal("b,c", Guids(ctx.UpdatePartList));
            Assert.Equal("b", Guids(ctx.UpdatePartListNotGenerated));
            Assert.Equal("a", Guids(ctx.DeletePartList));
            Assert.Equal("e", Guids(ctx.SamePartList));
            Assert.Equal("e", Guids(ctx.InvalidParts));
            // The category lists leave out parts of categories the application database lacks.
            Assert.Equal("", Guids(ctx.PartsByCategory.Add));
            Assert.Equal("b,c", Guids(ctx.PartsByCategory.Update));
            Assert.Equal("a", Guids(ctx.PartsByCategory.Delete));

            ctx.UpgradeType = UpgradeCommandContext.EUpgradeType.AddAndUpdate;
            // Under AddAndUpdate, the three numbers equal the lengths of AddPartList (d),
            // UpdatePartListNotGenerated (b) and DeletePartList (a).
            Assert.Equal(new[] { 1, 1, 1 }, new[] { ctx.AddCount, ctx.UpdateCount, ctx.DeleteCount });
            ctx.UpgradeType = UpgradeCommandContext.EUpgradeType.Synchronize;
            ctx.UpdateGeneratedParts = true;
            // Under Synchronize with generated parts updated, the numbers equal the lengths of
            // PartsByCategory.Add, Update and Delete. So d, whose category c2 the application
            // lacks, is not counted, and the generated c is counted.
            Assert.Equal(new[] { 0, 2, 1 }, new[] { ctx.AddCount, ctx.UpdateCount, ctx.DeleteCount });
        }
    }
}
