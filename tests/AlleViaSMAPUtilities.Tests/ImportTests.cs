/*
 * Each test builds a fresh Catalogue, writes part files into its folder or a temporary one, and
 * runs one of Import's entry points. It then checks the result by counting database rows or by
 * reading the file back. ImportStd collects every ErrorOccurred report as "file: message", so an
 * empty list means every file went in. Tests that need only the file or only the message subscribe
 * themselves.
 */
using System;
using System.Collections.Generic;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Utilities.SMARTINSTALLER;
using System.IO;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Utilities.Importing;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    /// <summary>
    /// Registering standard parts and user files in a catalogue database.
    /// </summary>
    [Collection("Settings")]
    public class ImportTests
    {
        [Fact]
        public void AFolderOfStandardPartsIsRegisteredOnce()
        {
            using (Catalogue c = new Catalogue())
            {
                c.StdPart(@"Screws/screw m6.par", @"Fasteners\Screws", "Screw M6", "6 mm");
                c.StdPart(@"Screws/screw m8.par", @"Fasteners\Screws", "Screw M8", "8 mm");
                c.StdPart(@"Washers/washer 8.par", @"Fasteners\Washers", "Washer 8", "8 mm");

                Assert.Empty(Catalogue.ImportStd(c.Folder));
                // Three files in two category folders give three documents and two categories;
                // id_cat > 0 counts only documents filed under a category.
                Assert.Equal(3, c.Count("select count(*) from documents where id_cat > 0"));
                Assert.Equal(2, c.Count("select count(*) from categories"));
                // The number of category–property links is kept so the repeat import can be shown
                // to add none.
                int links = c.Count("select count(*) from cats_prop");

                // The second import as a program of its own runs it.
                Catalogue.Restart();
                Assert.Empty(Catalogue.ImportStd(c.Folder));
                // Importing files that are already registered changes nothing: the counts stay at
                // 3, 2 and the saved link count.
                Assert.Equal(3, c.Count("select count(*) from documents where id_cat > 0"));
                Assert.Equal(2, c.Count("select count(*) from categories"));
                Assert.Equal(links, c.Count("select count(*) from cats_prop"));

                // A part added later, with the links of the parts gathered too.
                c.StdPart(@"Screws/screw m10.par", @"Fasteners\Screws", "Screw M10", "10 mm");
                // Only the M10 screw is new, so the document count goes from 3 to 4 even with
                // links gathered.
                Assert.Empty(Catalogue.ImportStd(c.Folder, true));
                Assert.Equal(4, c.Count("select count(*) from documents where id_cat > 0"));

                // A part the database refuses (priority 0) is reported and not registered.
                string refused = c.StdPart(@"Washers/washer 6.par", @"Fasteners\Washers", "Washer 6", "6 mm");
                SMAPInfo si = new SMAPInfo();
                si.Read(refused);
                // Priority 0, written back into the file, is what makes the database refuse this
                // part.
                si.ss.SD.nPriority = 0;
                si.Write(refused);
                List<string> errors = Catalogue.ImportStd(c.Folder);
                Assert.Single(errors);
                // The single error starts with the refused file's full path and ": ", and the
                // document count stays at 4.
                Assert.StartsWith(refused + ": ", errors[0]);
                Assert.Equal(4, c.Count("select count(*) from documents where id_cat > 0"));
            }
        }

        [Fact]
        public void AFolderOutsideTheStandardFolderIsRefused()
        {
            using (Catalogue c = new Catalogue())
            {
                string other = Path.GetTempPath();
                List<string> errors = new List<string>();
                Import import = new Import(false);
                import.ErrorOccurred += (file, message) => errors.Add(message);
                // The temporary path lies outside the standard folder, so LoadFiles returns no
                // files and reports the strChooseSTD text as its only error.
                Assert.Equal(0, import.LoadFiles(other, false, "PAR", ImportMode.STD).Count);
                Assert.Equal(new[] { LocalLRS.GetStr("strChooseSTD") }, errors);
            }
        }

        [Fact]
        public void ALinkFileNeedsItsContainer()
        {
            using (Catalogue c = new Catalogue())
            {
                string lnk = Path.Combine(c.Folder, "LNK_bolt.ncf");
                // A .par path counts as present here even though no such file was written.
                Assert.True(Import.DAT_fileExists(Path.Combine(c.Folder, "bolt.par")));
                Assert.False(Import.DAT_fileExists(lnk));
                File.WriteAllText(Path.Combine(c.Folder, "DAT_bolt.dat"), "");
                // Once DAT_bolt.dat exists, the LNK_bolt.ncf link is found, and the next line
                // finds it with the prefix in lower case too.
                Assert.True(Import.DAT_fileExists(lnk));
                Assert.True(Import.DAT_fileExists(Path.Combine(c.Folder, "lnk_bolt.ncf")));
            }
        }

        [Fact]
        public void SmartImportRegistersOnlyThePartsOfTheGivenGuids()
        {
            using (Catalogue c = new Catalogue())
            {
                string g1 = Guid.NewGuid().ToString("N"), g2 = Guid.NewGuid().ToString("N");
                // One family file holds both nuts, and the smart import's dictionary names only
                // g2, so only Nut M8 is registered and g1 has no document IDs.
                string file = c.Family(@"Nuts/nuts.par", @"Fasteners\Nuts", "Nut M6", g1, "Nut M8", g2);
                var sets = new Microsoft.VisualBasic.Collection();
                sets.Add(new Multipar { Name = file, GUIDs = new Dictionary<string, string> { { g2, g2 } } });
                new Import(false).Import_Smart(sets, true, "test");
                Assert.Equal(0, DBDoc.Get_DocIDs_By_GUID(g1).Length);
                Assert.Equal(1, DBDoc.Get_DocIDs_By_GUID(g2).Length);

                // A part file without parts data, and a part the database refuses (priority 0), are reported.
                string plain = c.PartFile(@"Nuts/plain.par");
                // The family's first part, Nut M6 under g1, is set to priority 0 so that the
                // database refuses it.
                SMAPInfo si = new SMAPInfo();
                si.Read(file);
                si.ms.SD(0).nPriority = 0;
                si.Write(file);
                List<string> errors = new List<string>();
                Import import = new Import(false);
                import.ErrorOccurred += (f, message) => errors.Add(f);
                import.Import_Smart(plain, new Dictionary<string, string>(), true, "test");
                import.Import_Smart(plain, new Dictionary<string, string>(), true, "test", new PropsDict(), false);
                import.Import_Smart(file, new Dictionary<string, string> { { g1, g1 } }, true, "test");
                // Both calls with plain, a part file without parts data, report it, and the
                // request for g1 is refused, which gives three errors in all.
                Assert.Equal(3, errors.Count);
                Assert.Equal(plain, errors[0]);
                Assert.Equal(plain, errors[1]);
                Assert.Equal(0, DBDoc.Get_DocIDs_By_GUID(g1).Length);
            }
        }

        [Fact]
        public void UserFilesAreRegisteredOutsideTheStandardFolder()
        {
            using (Catalogue c = new Catalogue())
            {
                // The user folder lies outside the catalogue's standard folder, and the finally
                // block removes it whether or not the asserts pass.
                string user = Path.Combine(Path.GetTempPath(), "util009-user-" + Guid.NewGuid().ToString("N"));
                Directory.CreateDirectory(user);
                try
                {
                    string file = Path.Combine(user, "bracket.par");
                    File.WriteAllText(file, "");
                    // An empty file is given properties by WriteAllProps before Import_EXIST
                    // registers it. It then has a document ID and is the only document with id_cat
                    // <= 0.
                    Assert.True(AlleVia.SMAP.Base.Cad.CadServer.CADMan.WriteAllProps(file, new PropMan(), true));
                    new Import(false).Import_EXIST(file, "test", false);
                    Assert.True(DBDoc.Get_DocID_By_FilePath(file) > 0);
                    Assert.Equal(1, c.Count("select count(*) from documents where id_cat <= 0"));
                }
                finally
                {
                    Directory.Delete(user, true);
                }
            }
        }

        [Fact]
        public void GuidatorWritesTheDatabaseGuidsIntoTheFiles()
        {
            using (Catalogue c = new Catalogue())
            {
                string file = c.StdPart(@"Pins/pin 4.par", @"Fasteners\Pins", "Pin 4", "4 mm");
                Assert.Empty(Catalogue.ImportStd(c.Folder));
                string guid = Guid.NewGuid().ToString("N");
                // The database's GUID for the document is replaced with a new one, and
                // Assing_STD_GUIDS must then write it into the file's parts data.
                DBDoc.gd_UpdateDocGUID(DBDoc.Get_DocID_By_FilePath(file), guid);
                new Guidator().Assing_STD_GUIDS(false);
                SMAPInfo si = new SMAPInfo();
                si.Read(file);
                Assert.Equal(guid, si.ss.SD.guidPart);
            }
        }
    }
}
