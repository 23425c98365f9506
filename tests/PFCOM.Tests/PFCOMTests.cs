/*
 * Drives the PFCOM automation server the way a host does. Each test gets a configuration folder of
 * its own and a licence server that refuses requests. The constructor stores the server's address
 * in the registry, initialises the settings and saves them into the new folder. Dispose writes
 * back the two registry values read before that, initialises the settings again, stops the server
 * and deletes the folder. Because the tests change shared settings and registry values, they
 * belong to the Settings collection.
 */
using System;
using System.IO;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.LangResImpl;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.GUIDS;
using Microsoft.VisualBasic;
using Xunit;

namespace AlleVia.SMAP.PFCOM.Tests
{
    /// <summary>
    /// PFCOM as a host calls it, with the refusing licence server registered and a configuration folder of its own.
    /// </summary>
    [Collection("Settings")]
    public class PFCOMTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance of the class for each test, so every test gets a fresh
        /// folder name. Dispose deletes the folder recursively.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "pfcom-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Field initialisers run before the constructor body, so this value and the next are read
        /// before the constructor overwrites them. Dispose writes them back.
        /// </summary>
        private readonly string configBefore = RegServer.GetUserSetting("Settings", "ConfigFolder", "");
        private readonly string serverBefore = RegServer.GetUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "");
        /// <summary>
        /// The server is constructed with port 0. The constructor takes the port actually in use
        /// from server.Port.
        /// </summary>
        private readonly LicenseServer.RefusingLicenseServer server = new LicenseServer.RefusingLicenseServer(0);

        public PFCOMTests()
        {
            // Points the licence client at the refusing server before the settings are
            // initialised, so PFCOM's licence requests in these tests reach that server.
            RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "localhost:" + server.Port);
            BaseSettings.InititializeSettings();
            BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
            BaseSettings.ConfigFolder = folder;
            Settings.GUIDAuthorityMode = GUID_AUTHORITY.TEST_AUTHORITY;
            // Writes the settings into the folder set just above. A failed save fails the test
            // during construction, before any test body runs.
            Assert.True(Settings.SaveSettings());
        }

        public void Dispose()
        {
            RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, serverBefore);
            RegServer.SaveUserSetting("Settings", "ConfigFolder", configBefore);
            // The settings are initialised again only after both registry values are restored, so
            // they are built from the earlier values.
            BaseSettings.InititializeSettings();
            // The server is stopped before the folder is removed.
            server.Dispose();
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Exists only to expose the protected static _pfApp field, which the last test expects
        /// Start to set.
        /// </summary>
        private class Host : PFCOM
        {
            public static PartFinderAppLib.PartFinderApp App => _pfApp;
        }

        [Fact]
        public void HostCreatesTheServerByProgIdAndInitStopsAtTheLicence()
        {
            // The object is created by ProgID through Visual Basic's CreateObject, the way a
            // scripting host would create it. The result is dispatched dynamically, and IsType
            // confirms it is the managed PFCOM class itself.
            dynamic pf = Interaction.CreateObject("AlleVia.SMAP.PFCOM.PFCOM");
            Assert.IsType<PFCOM>(pf);
            // Init is expected to fail here, because the licence server refuses. LoadSettings on
            // the test folder still works and is expected to return 32768.
            Assert.False(pf.Init(false));
            Assert.Equal(32768, pf.LoadSettings(folder));
        }

        /// <summary>
        /// A full SaveSettings() goes on to set up its SQL Server profile, which fails here only after some 100 s of
        /// connecting; what runs is the folder check before it and the save of the configuration folder alone.
        /// </summary>
        [Fact]
        public void SettingsPropertiesRoundTripThroughTheConfigFolder()
        {
            string smap = Path.Combine(folder, "smap");
            var pf = new PFCOM { SMAPFolder = smap, CreatingOfFolders = false };
            // Returns 2 because the folder check rejects smap: that folder does not exist and may
            // not be created. This happens before the SQL Server profile setup is reached.
            Assert.Equal(2, pf.SaveSettings());
            // Passing true saves only the configuration folder. It returns 0 and makes smap the
            // configuration folder.
            Assert.Equal(0, pf.SaveSettings(true));
            Assert.Equal(smap, BaseSettings.ConfigFolder);

            // the settings file the Administrator writes into that folder
            Settings.WorkingFolder = folder;
            Settings.SeparatorPrefix = "#";
            Settings.OverwritePartsMode = Settings.EOverwritePartsMode.Replace;
            Settings.PlaceToDraftMode = Settings.EPlaceToDraftMode.Link;
            Settings.CopyToWorkingFolder = EConfigCheckBoxAccess.FIXED_ON;
            Settings.UseASMWorkingFolder = EConfigCheckBoxAccess.EDITABLE;
            Assert.True(Settings.SaveSettings());

            var back = new PFCOM();
            Assert.Equal(32768, back.LoadSettings());
            // The expected values follow from the settings above. Replace turns UseIdenticalParts
            // on. Link turns EmbedObjectInDraft off. FIXED_ON gives CopyToWorkingFolder on but not
            // editable. EDITABLE gives UseAssemblyAsWorkingFolder off but editable.
            Assert.Equal(new object[] { folder, "#", true, false, true, false, false, true },
                new object[] { back.WorkingFolder, back.Prefix, back.UseIdenticalParts, back.EmbedObjectInDraft, back.CopyToWorkingFolder,
                    back.AccessCopyToWorkingFolder, back.UseAssemblyAsWorkingFolder, back.AccessUseAssemblyAsWorkingFolder });
        }

        [Fact]
        public void IsStandardPartTellsPartsDataFromNone()
        {
            // The files are classified by the SMAP data written into them. Single-stream data
            // gives GENERATED_PART and multi-stream data gives MULTI_PART. An empty file and a
            // path that does not exist both give NOT_STANDARD; neither throws.
            string single = Path.Combine(folder, "single.par"), multi = Path.Combine(folder, "multi.par"), plain = Path.Combine(folder, "plain.par");
            new SMAPInfo(STREAM_TYPE.SINGLE_STREAM).Write(single);
            new SMAPInfo(STREAM_TYPE.MULTI).Write(multi);
            File.WriteAllText(plain, "");
            var pf = new PFCOM();
            Assert.Equal(PFCOM.SP_RESULT.GENERATED_PART, pf.IsStandardPart(single));
            Assert.Equal(PFCOM.SP_RESULT.MULTI_PART, pf.IsStandardPart(multi));
            Assert.Equal(PFCOM.SP_RESULT.NOT_STANDARD, pf.IsStandardPart(plain));
            Assert.Equal(PFCOM.SP_RESULT.NOT_STANDARD, pf.IsStandardPart(Path.Combine(folder, "missing.par")));
        }

        [Fact]
        public void GuidsComeFromTheTestAuthorityAndProcessPropertiesKeepTheirOwn()
        {
            // Registers an English resource that gives prp1 the text "Process time". This lets
            // that name be matched to process property 1 further down.
            LRS.Instance.AddProvider(new ResourceProvider(new[] { LocalLRS.NS }, new[] { "[" + LRS.LangToSymbol(Language.English) + "]\nprp1=Process time" }));
            var pf = new PFCOM();
            pf.LoadSettings(folder);
            string ch = "", cat = "", part = "", prop = "";
            // The same request returns false the first time and true the second time. On the
            // second call ch is already filled from the first.
            Assert.False(pf.AssignCharGUID(new[] { "Length" }, new[] { (int)Language.English }, (int)PROP_CLASS.SMAP, 0, ref ch));
            Assert.True(pf.AssignCharGUID(new[] { "Length" }, new[] { (int)Language.English }, (int)PROP_CLASS.SMAP, 0, ref ch));
            Assert.False(pf.AssignCatGUID(new[] { @"Fasteners\Pins" }, new[] { (int)Language.English }, new[] { ch }, 1, ref cat));
            Assert.False(pf.AssignPartGUID(cat, 1, ref part));
            // The characteristic, the category and the part each get a different GUID.
            Assert.Equal(3, new[] { ch, cat, part }.Distinct().Count());

            // With the PROCESS class, the name registered above yields the fixed GUID of process
            // property 1. prop is cleared before the next call because it is passed by ref.
            Assert.False(pf.AssignPropGUID("Process time", (int)PROP_CLASS.PROCESS, ref prop));
            Assert.Equal(DataGuide.GetProcessPropGUID(PROCESS_ID.PID1), prop);
            prop = "";
            // The same name with the CUSTOM class gets a different GUID.
            Assert.False(pf.AssignPropGUID("Process time", (int)PROP_CLASS.CUSTOM, ref prop));
            Assert.NotEqual(DataGuide.GetProcessPropGUID(PROCESS_ID.PID1), prop);
        }

        /// <summary>
        /// PFCOM's configuration names no database here, so it keeps the catalogue the host has open: a MariaDB
        /// catalogue made for the test, holding a part of catalogue 1 (Fasteners).
        /// </summary>
        [Fact]
        public void CataloguePartIsFoundRegisteredAndItsLicenceRefused()
        {
            // Needs a MariaDB server on the local host that accepts user and password smap. The
            // database name is "t" plus 12 hex characters of a new GUID, so runs do not share a
            // database.
            Settings.DBType = DBType.MySQL;
            Settings.DBServer = "127.0.0.1";
            Settings.DBServerUser = Settings.DBServerPwd = "smap";
            string name = "t" + Guid.NewGuid().ToString("N").Substring(0, 12), errs = "";
            Assert.True(new MySQLDBCreator().CreateDB(Settings.DBServer, name, ref errs), errs);
            try
            {
                // Fills the new database with the standard properties and the supported languages.
                Administrative.OnNewDBFill(Cache.StdProperties, Settings.SupportedLanguages, Settings.DefaultLanguage, "");
                Assert.True(Settings.SaveSettings());
                DBCache.UseDB = true;
                string file = Path.Combine(folder, "pin.par"), plain = Path.Combine(folder, "plain.par");
                // The CAD manager gives the empty file its file properties. plain.par is copied
                // before the SMAP data is written, so it has the file properties but no SMAP data,
                // and RegisterFile refuses it.
                File.WriteAllText(file, "");
                Assert.True(CadServer.CADMan.WriteAllProps(file, new PropMan(), true));
                File.Copy(file, plain);
                // A single-stream part of catalogue 1, version 1.0, with new category and part
                // GUIDs, named Pin 8 under Fasteners\Pins.
                var si = new SMAPInfo(STREAM_TYPE.SINGLE_STREAM);
                si.ss.SH.nCatalogID = (CATALOG_ID)1;
                si.ss.SH.PartVersion = new SmapVersion(1, 0);
                si.ss.SH.guidCat = Guid.NewGuid().ToString("N");
                si.ss.SD.guidPart = Guid.NewGuid().ToString("N");
                si.ss.LH(Language.English).strCatPath = @"Fasteners\Pins";
                si.ss.LD(Language.English).strPartName = "Pin 8";
                si.ss.SD.nPriority = 1;
                si.Write(file);
                var cat = new Category();
                bool abort = false;
                // Reads the part into a category and synchronises that category with the open
                // database, where PFCOM then looks the part up.
                Assert.True(cat.ReadSmapInfo(file, ref abort));
                cat.Synchronize(ref abort);

                var pf = new PFCOM();
                // FindOriginDoc returns an array of strings. Index 0 holds the document ID as
                // text, index 2 the file path and index 7 the category path.
                string[] doc = pf.FindOriginDoc(file);
                Assert.Equal(new[] { file, @"Fasteners\Pins" }, new[] { doc[2], doc[7] });
                // A real document ID reaches the refusing server and gets LIC_ERROR_ML.
                // int.MaxValue names no document and gets LIC_INVALID_DOC.
                Assert.Equal(PFCOM.LICENSE_RESULT.LIC_ERROR_ML, pf.GetLicense(int.Parse(doc[0])));
                Assert.Equal(PFCOM.LICENSE_RESULT.LIC_INVALID_DOC, pf.GetLicense(int.MaxValue));
                Assert.True(pf.RegisterFile(file, Guid.Empty));
                Assert.False(pf.RegisterFile(plain, Guid.Empty));
            }
            finally
            {
                // Runs even when an assertion fails. UseDB is switched off first, then the
                // database is dropped under the name with the xsmp95_ prefix.
                DBCache.UseDB = false;
                new MySQLDBCreator().DropDB(Settings.DBServer, "xsmp95_" + name, ref errs);
            }
        }

        /// <summary>
        /// A family member not generated yet is generated when a host asks for it. PFCOM's configuration names no
        /// database, so it keeps the catalogue opened here; it shows each part it generates in a message box.
        /// </summary>
        [Fact]
        public void GeneratePartMakesThePartFile()
        {
            using (Catalogue c = new Catalogue())
            {
                Category cat = c.AddCategory(@"Pins\Grooved pins", "Length", new[] { "Grooved pin 5x20", "Grooved pin 5x30" }, new[] { 20.0, 30.0 });
                // The database name is cleared and saved, so PFCOM's configuration names no
                // database and PFCOM keeps the catalogue opened here.
                Settings.DBName = "";
                Assert.True(Settings.SaveSettings());
                StdDocument doc = cat.DocbyID.Values.Cast<StdDocument>().Single(d => d.PartName == "Grooved pin 5x30");
                object cad = null;
                // Schedules the closing of the next modal window, the message box GeneratePart
                // shows. The scheduling has to happen before the call that opens that window.
                PartFinderLib.Tests.Finder.Answer(f => f.Close());
                // cad is passed by ref and starts as null.
                string file = new PFCOM().GeneratePart(doc.ID, false, ref cad);
                Assert.True(File.Exists(file), file);
            }
        }

        [Fact]
        public void StartReachesThePartFinderAndCloseQuitsIt()
        {
            // Host is used only to reach the static application field. Close is called once before
            // Start and once after the check.
            var pf = new Host();
            pf.Close();
            pf.Start();
            Assert.NotNull(Host.App);
            pf.Close();
        }
    }
}
