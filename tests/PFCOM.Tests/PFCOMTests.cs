using System;
using System.IO;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.LangResImpl;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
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
        private readonly string folder = Path.Combine(Path.GetTempPath(), "pfcom-" + Guid.NewGuid().ToString("N"));
        private readonly string configBefore = RegServer.GetUserSetting("Settings", "ConfigFolder", "");
        private readonly string serverBefore = RegServer.GetUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "");
        private readonly LicenseServer.RefusingLicenseServer server = new LicenseServer.RefusingLicenseServer(0);

        public PFCOMTests()
        {
            RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "localhost:" + server.Port);
            BaseSettings.InititializeSettings();
            BaseSettings.ConfigFolder = folder;
            Settings.GUIDAuthorityMode = GUID_AUTHORITY.TEST_AUTHORITY;
            Assert.True(Settings.SaveSettings());
        }

        public void Dispose()
        {
            RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, serverBefore);
            RegServer.SaveUserSetting("Settings", "ConfigFolder", configBefore);
            BaseSettings.InititializeSettings();
            server.Dispose();
            Directory.Delete(folder, true);
        }

        private class Host : PFCOM
        {
            public static PartFinderAppLib.PartFinderApp App => _pfApp;
        }

        [Fact]
        public void HostCreatesTheServerByProgIdAndInitStopsAtTheLicence()
        {
            dynamic pf = Interaction.CreateObject("AlleVia.SMAP.PFCOM.PFCOM");
            Assert.IsType<PFCOM>(pf);
            Assert.False(pf.Init(false));
            Assert.Equal(32768, pf.LoadSettings(folder));
        }

        [Fact]
        public void SettingsPropertiesRoundTripThroughTheConfigFolder()
        {
            var pf = new PFCOM { SMAPFolder = folder, Prefix = "#", Suffix = "~", UseIdenticalParts = true, EmbedObjectInDraft = false,
                CopyToWorkingFolder = true, AccessCopyToWorkingFolder = false, UseAssemblyAsWorkingFolder = false, AccessUseAssemblyAsWorkingFolder = true };
            Assert.Equal(0, pf.SaveSettings(true));
            Assert.Equal(folder, BaseSettings.ConfigFolder);
            // the folder tree is made and the values go to the settings; no SQL Server takes the database profile
            Assert.Equal(4, pf.SaveSettings());
            Assert.True(Directory.Exists(pf.ParentPartsSubfolder));
            Assert.True(Settings.SaveSettings());

            var back = new PFCOM();
            Assert.Equal(32768, back.LoadSettings(folder));
            Assert.Equal(new object[] { "#", "~", true, false, true, false, false, true, Path.Combine(folder, "Working folder") },
                new object[] { back.Prefix, back.Suffix, back.UseIdenticalParts, back.EmbedObjectInDraft, back.CopyToWorkingFolder,
                    back.AccessCopyToWorkingFolder, back.UseAssemblyAsWorkingFolder, back.AccessUseAssemblyAsWorkingFolder, back.WorkingFolder });
        }

        [Fact]
        public void IsStandardPartTellsPartsDataFromNone()
        {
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
            LRS.Instance.AddProvider(new ResourceProvider(new[] { LocalLRS.NS }, new[] { "[" + LRS.LangToSymbol(Language.English) + "]\nprp1=Process time" }));
            var pf = new PFCOM();
            pf.LoadSettings(folder);
            string ch = "", cat = "", part = "", prop = "";
            Assert.False(pf.AssignCharGUID(new[] { "Length" }, new[] { (int)Language.English }, (int)PROP_CLASS.SMAP, 0, ref ch));
            Assert.True(pf.AssignCharGUID(new[] { "Length" }, new[] { (int)Language.English }, (int)PROP_CLASS.SMAP, 0, ref ch));
            Assert.False(pf.AssignCatGUID(new[] { @"Fasteners\Pins" }, new[] { (int)Language.English }, new[] { ch }, 1, ref cat));
            Assert.False(pf.AssignPartGUID(cat, 1, ref part));
            Assert.Equal(3, new[] { ch, cat, part }.Distinct().Count());

            Assert.False(pf.AssignPropGUID("Process time", (int)PROP_CLASS.PROCESS, ref prop));
            Assert.Equal(DataGuide.GetProcessPropGUID(Document.PROCESS_ID.PID1), prop);
            prop = "";
            Assert.False(pf.AssignPropGUID("Process time", (int)PROP_CLASS.CUSTOM, ref prop));
            Assert.NotEqual(DataGuide.GetProcessPropGUID(Document.PROCESS_ID.PID1), prop);
        }

        [Fact]
        public void StartReachesThePartFinderAndCloseQuitsIt()
        {
            var pf = new Host();
            pf.Close();
            pf.Start();
            Assert.NotNull(Host.App);
            pf.Close();
        }
    }
}
