/*
 * Works the document layer against a Catalogue opened per test: documents are synchronized into
 * the database, read back through DBDocument or UserDocument, generated from their templates,
 * imported, given a new status and compared by revision. Each test opens its Catalogue in a using
 * block and builds part files through PartFile, whose trailing arguments come in name and value
 * pairs that the tests later expect as custom properties. The class is in the Settings collection,
 * so xUnit runs it one test at a time with the other classes of that collection, which change the
 * same global Settings.
 */
using System;
using System.IO;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.GUIDS;
using Xunit;

namespace AlleVia.SMAP.Document.Tests
{
    [Collection("Settings")]
    public class DocumentTests
    {
        /// <summary>
        /// Round trip: Synchronize must give the document a positive ID, and reading that ID back
        /// must return the same path, priority and the Norm value passed to PartFile.
        /// </summary>
        [Fact]
        public void StandardPartFileIsSynchronizedAndReadBack()
        {
            using (Catalogue c = new Catalogue())
            {
                string file = c.PartFile("screw m8.par", "Norm", "ISO 4017");
                // PriorityID is set before Synchronize so the read-back can check that it was
                // stored.
                StdDocument doc = new StdDocument(file) { PriorityID = 1 };
                doc.Synchronize();
                Assert.True(doc.ID > 0);

                DBDocument back = new DBDocument();
                back.DB_Read(doc.ID);
                // The property values are read by a call of their own after DB_Read, and the Norm
                // check below depends on it.
                back.DB_ReadPropVals(true);
                Assert.Equal(file, back.FilePath);
                Assert.Equal(1, back.PriorityID);
                Assert.Equal("ISO 4017", back.Properties.GetCustom("Norm"));
            }
        }

        /// <summary>A database error while the property values are written fails the synchronization instead of passing for done.</summary>
        [Fact]
        public void FailedPropertyValueWriteFailsTheSynchronization()
        {
            using (Catalogue c = new Catalogue())
            {
                StdDocument doc = new StdDocument(c.PartFile("nut m6.par", "Norm", "ISO 4032")) { PriorityID = 1 };
                // A direct connection to the catalogue's own database, named by c.Name, drops the
                // table of property values, so writing them during Synchronize has nowhere to go.
                using (var cn = new MySql.Data.MySqlClient.MySqlConnection("server=" + Catalogue.Server + ";user id=smap;password=smap;SslMode=None;database=" + c.Name))
                {
                    cn.Open();
                    new MySql.Data.MySqlClient.MySqlCommand("drop table doc_prop_vals", cn).ExecuteNonQuery();
                }
                bool registered = false;
                // AfterRegistrate marks a finished registration; the test requires that it never
                // fires once the property write has thrown.
                doc.AfterRegistrate += d => registered = true;

                // ThrowsAny accepts Exception or any subtype, so the test does not depend on the
                // exact type the database layer raises.
                Assert.ThrowsAny<Exception>(() => doc.Synchronize());
                Assert.False(registered);
            }
        }

        /// <summary>A generation from a template that is gone only records MissingSource, in the document and in the database.</summary>
        [Fact]
        public void GeneratingFromAMissingTemplateMarksTheDocument()
        {
            using (Catalogue c = new Catalogue())
            {
                StdDocument doc = new StdDocument(c.PartFile("bolt m10.par")) { PriorityID = 1 };
                // The document is registered first so that it has an ID under which the stored
                // status can be read back.
                doc.Synchronize();
                // Pointing SourceFP at a file name that is never created makes the template
                // missing.
                doc.SourceFP = Path.Combine(c.Folder, "gone.par");
                // Generate is expected to return normally; the missing source shows only in
                // StatusID, on the object and, after DB_Read, in the stored row.
                doc.Generate(new EmptyLogMan(false), false);
                Assert.Equal(STATUS.MissingSource, doc.StatusID);
                DBDocument back = new DBDocument();
                back.DB_Read(doc.ID);
                Assert.Equal(STATUS.MissingSource, back.StatusID);
            }
        }

        [Fact]
        public void VariantIsGeneratedFromItsTemplate()
        {
            using (Catalogue c = new Catalogue())
            {
                string mother = c.PartFile("washer.par");
                // STREAM_TYPE.MULTI makes NewInfo put the part data under ms at member index 0
                // instead of under ss.
                SMAPInfo si = GuidTests.NewInfo(@"Fasteners\Washers", "Diameter", STREAM_TYPE.MULTI);
                si.ms.LD(Settings.DefaultLanguage, 0).strPartFileName = "washer m8";
                si.Write(mother);
                Category cat = new Category();
                bool abort = false;
                // ReadSmapInfo reports success through its return value and takes abort by
                // reference; Synchronize then registers the category and its documents, of which
                // Single expects exactly one.
                Assert.True(cat.ReadSmapInfo(mother, ref abort));
                cat.Synchronize(ref abort);
                StdDocument variant = (StdDocument)cat.DocbyID.Values.Cast<StdDocument>().Single();
                variant.Properties.SetCustom("Finish", "zinc");
                // The Finish value is stored in the database before generating, and the test
                // expects it among the generated file's properties.
                variant.DB_Write_PropVals();

                variant.Generate(new EmptyLogMan(false), false);

                Assert.True(File.Exists(variant.FilePath));
                PropMan pm = new PropMan();
                pm.ReadFile(variant.FilePath);
                Assert.Equal("zinc", pm.GetCustom("Finish"));
            }
        }

        /// <summary>A generation that fails after opening the template closes it unsaved and turns the CAD alerts back on.</summary>
        [Fact]
        public void FailedGenerationClosesTheTemplate()
        {
            using (Catalogue c = new Catalogue())
            {
                string mother = c.PartFile("stud.par");
                SMAPInfo si = GuidTests.NewInfo(@"Fasteners\Studs", "Length");
                si.gs = new GenStream();
                // The generation data gets a Length variable; the summary's failure after opening
                // the template is what the call below must end in.
                si.gs.gds.Vars.AddVarsRow("Length", 0, 2, "cm");
                Base.Cad.CADClient cm = Base.Cad.CadServer.CADMan;
                // Connect is tried only when no connection exists yet; the document count and
                // alert setting taken next are the baseline compared after the failure.
                Assert.True(cm.IsConnected() || cm.Connect(false));
                int open = cm.DocumentsCount;
                bool alerts = cm.DisplayAlerts;

                // GenerateFromSMAPInfo is called directly, not through a document, with the mother
                // file and a target path in the catalogue folder.
                Assert.Throws<GenCADFailedException>(() => StdGen.GenerateFromSMAPInfo(new StdGenOptions(), new PropMan(), null, si, 0, mother, Path.Combine(c.Folder, "stud 20.par"), null, false));

                // An equal document count means the template was closed, and an equal
                // DisplayAlerts means the alert setting was put back.
                Assert.Equal(open, cm.DocumentsCount);
                Assert.Equal(alerts, cm.DisplayAlerts);
            }
        }

        /// <summary>A family member other than the first is generated with its own value from the database.</summary>
        [Fact]
        public void FamilyMemberIsGeneratedWithItsOwnValue()
        {
            using (Catalogue c = new Catalogue())
            {
                Language l = Settings.DefaultLanguage;
                string mother = c.PartFile("grooved pin.par");
                SMAPInfo si = GuidTests.NewInfo(@"Pins\Grooved pins", "Length", STREAM_TYPE.MULTI);
                // Two members are built: i = 0 gives Grooved pin 5x20 with value 20, i = 1 gives
                // Grooved pin 5x30 with value 30, each with priority 1 and the same text as part
                // name and file name.
                for (int i = 0; i < 2; i++)
                {
                    si.ms.LD(l, i).strPartName = si.ms.LD(l, i).strPartFileName = "Grooved pin 5x" + (20 + 10 * i);
                    si.ms.SD(i).nPriority = 1;
                    // GetItem(0, i, l) takes characteristic 0 of member i; the changed item is
                    // stored back with SetItem.
                    PropItem v = si.pm.GetItem(0, i, l);
                    v.setVal(20 + 10 * i);
                    si.pm.SetItem(v);
                }
                si.Write(mother);
                Category cat = new Category();
                bool abort = false;
                Assert.True(cat.ReadSmapInfo(mother, ref abort));
                cat.Synchronize(ref abort);
                // The second member is picked by the start of its file name without extension,
                // 5x30, so the test covers a member other than the first.
                StdDocument second = cat.DocbyID.Values.Cast<StdDocument>().Single(d => d.FileNameWE.StartsWith("Grooved pin 5x30"));

                second.Generate(new EmptyLogMan(false), false);

                SMAPInfo back = new SMAPInfo();
                back.Read(second.FilePath);
                // The generated file is read at member index 0, and its value must be 30, the
                // second member's own, not the first member's 20.
                Assert.Equal(30, back.pm.GetItem(0, 0, l).numVal(0));
            }
        }

        /// <summary>Import checks the file and the working folder; a file that is not there is refused.</summary>
        [Fact]
        public void UserFileIsImported()
        {
            using (Catalogue c = new Catalogue())
            {
                // The work folder is not made beforehand; the Directory.Exists check expects
                // Import to create it.
                string dest = Path.Combine(c.Folder, "work");
                string err = "";
                UserDocument doc = new UserDocument(c.PartFile("bracket.par"));
                // err is passed by reference and used as the assertion message, so a failed import
                // shows its reason.
                Assert.True(doc.Import(null, false, false, dest, "bracket.par", FileServer.FILE_ATTRIBUTE.NORMAL, ref err), err);
                Assert.True(Directory.Exists(dest));

                UserDocument gone = new UserDocument(Path.Combine(c.Folder, "gone.par"));
                Assert.False(gone.Import(null, false, false, dest, "gone.par", FileServer.FILE_ATTRIBUTE.NORMAL, ref err));
                // The expected error is the Czech strFileNotFound text formatted with the missing
                // file's path.
                Assert.Equal(string.Format(LocalLRS.GetStr("strFileNotFound", null, Language.Czech), gone.FilePath), err);
            }
        }

        /// <summary>Of two revisions made from one document, the higher revision is the last one, whatever its version.</summary>
        [Fact]
        public void HigherRevisionOfADocumentIsTheLastOne()
        {
            using (Catalogue c = new Catalogue())
            {
                string status = StatusResolver.GetStatus(STATUS.NEW);
                // register creates and synchronizes a UserDocument whose status, revision, version
                // and parent go into the part file as custom properties, with an empty origin.
                System.Func<string, string, string, string, UserDocument> register = (name, rev, ver, parent) =>
                {
                    UserDocument d = new UserDocument(c.PartFile(name, UserDocument.strStatus, status, UserDocument.strRevision, rev,
                        UserDocument.strVersion, ver, UserDocument.strParentDoc, parent, UserDocument.strOriginDoc, ""));
                    d.Synchronize();
                    Assert.True(d.ID > 0);
                    return d;
                };
                // The base document lever.par is the parent of both revisions.
                register("lever.par", "0", "0", "template.par_cr");
                // Revision 1 carries version 5 and revision 2 version 0, so ordering by version
                // would favour revision 1, while the checks expect revision 2 to be the actual
                // one.
                UserDocument rev1 = register("lever r1.par", "1", "5", "lever.par");
                UserDocument rev2 = register("lever r2.par", "2", "0", "lever.par");

                UserDocument back = new UserDocument();
                back.DB_Read(rev2.ID);
                // Each revision is read back fresh from the database; AmIActualWithLinks(0) must
                // hold for revision 2 and fail for revision 1.
                Assert.True(back.AmIActualWithLinks(0));
                back = new UserDocument();
                back.DB_Read(rev1.ID);
                Assert.False(back.AmIActualWithLinks(0));
            }
        }

        /// <summary>Changing the status writes the managed properties into the file and makes it read-only; a destination gets the changed file.</summary>
        [Fact]
        public void UserFileStatusIsChanged()
        {
            using (Catalogue c = new Catalogue())
            {
                string file = c.PartFile("plate.par");
                UserDocument doc = new UserDocument(file);
                string err = "";
                // This overload changes the file in place; afterwards it must be read-only and
                // carry status NEW and revision 0.
                Assert.True(doc.ChangeStatus(file, new SmapManagProperties(FunctionTypes.NewDoc), ref err), err);
                Assert.True(File.GetAttributes(file).HasFlag(FileAttributes.ReadOnly));
                PropMan pm = new PropMan();
                pm.ReadFile(file);
                Assert.Equal(StatusResolver.GetStatus(STATUS.NEW), pm.GetCustom(UserDocument.strStatus));
                Assert.Equal("0", pm.GetCustom(UserDocument.strRevision));

                string released = Path.Combine(c.Folder, "bracket released.par");
                UserDocument other = new UserDocument(c.PartFile("bracket.par"));
                // The longer overload writes to a separate destination with the ReadOnly
                // attribute, and the status is then checked in that copy.
                Assert.True(other.ChangeStatus(released, new SmapManagProperties(FunctionTypes.NewDoc), false, false, FileServer.FILE_ATTRIBUTE.ReadOnly, ref err), err);
                Assert.True(File.Exists(released));
                pm = new PropMan();
                pm.ReadFile(released);
                Assert.Equal(StatusResolver.GetStatus(STATUS.NEW), pm.GetCustom(UserDocument.strStatus));
            }
        }

        /// <summary>A refresh tells its listeners before it reloads, so they still see the data as it was.</summary>
        [Fact]
        public void RefreshWarnsBeforeItReloads()
        {
            VisNavReport report = new VisNavReport();
            VisNavSet.VisualNodeRow root = report.RootVisualNode, seen = null;
            // seen captures the root node at the moment BeforeReportDataChanged fires; it must be
            // the old root, while after Refresh the report holds a different one.
            report.BeforeReportDataChanged += (s, e) => seen = report.RootVisualNode;
            report.Refresh();
            Assert.Same(root, seen);
            Assert.NotSame(root, report.RootVisualNode);
        }
    }
}
