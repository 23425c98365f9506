/*
 * Both tests change user or all-users settings and put back what they found. The first runs the
 * install agent twice with the same name and path pair: the "refresh" mark is set the first time
 * and left unchanged the second. The second points the licence client at a refusing server and
 * checks that both path changes throw LIC_LOCK_FAIL without moving the standard folder.
 */
using System;
using System.IO;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    /// <summary>
    /// The install agent's CAD-partner settings and the gated path change.
    /// </summary>
    [Collection("Settings")]
    public class SettingsTests
    {
        [Fact]
        public void InstallAgentWritesTheCadPartnersAndARefreshMarkOnlyOnChange()
        {
            // A fresh name per run means an earlier run's value cannot make the first call look
            // like no change.
            string name = "AddToolTest" + Guid.NewGuid().ToString("N");
            // The collection holds one pair: the name, then the path.
            Microsoft.VisualBasic.Collection pairs = new Microsoft.VisualBasic.Collection();
            pairs.Add(name);
            pairs.Add(@"C:\Partner\tool.exe");

            Assert.True(new SMAPAgent().RunInstallAgent(true, pairs));
            Assert.Equal(@"C:\Partner\tool.exe", BaseSettings.GetAllUsersTopSetting(name));
            string refresh = BaseSettings.GetAllUsersTopSetting("refresh");
            Assert.NotEqual("", refresh);

            Assert.True(new SMAPAgent().RunInstallAgent(true, pairs));
            Assert.Equal(refresh, BaseSettings.GetAllUsersTopSetting("refresh"));
        }

        [Fact]
        public void PathChangesStopAtTheLicenceGate()
        {
            string folder = Path.Combine(Path.GetTempPath(), "util009-" + Guid.NewGuid().ToString("N"));
            // The user's ConfigFolder and licence server are read first so that the finally block
            // can write them back.
            string before = RegServer.GetUserSetting("Settings", "ConfigFolder", "");
            string server = RegServer.GetUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "");
            try
            {
                BaseSettings.InititializeSettings();
                BaseSettings.ConfigFolder = folder;
                Settings.StandardFolder = folder;
                Assert.True(Settings.SaveSettings());
                // The server's Port is saved as the licence server, so both path changes ask this
                // server for their licence.
                using (var srv = new LicenseServer.RefusingLicenseServer(0))
                {
                    RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "localhost:" + srv.Port);
                    var par = new ConfigPathChange.PathChangeParams { pathOld = folder, pathNew = folder + "new" };
                    Assert.Contains("LIC_LOCK_FAIL", Assert.Throws<Exception>(() => ConfigPathChange.SacPathChange(par)).Message);
                    Assert.Contains("LIC_LOCK_FAIL", Assert.Throws<Exception>(() => ConfigPathChange.DBPathChange(par)).Message);
                }
                // The refused changes leave StandardFolder at the folder saved before them.
                Assert.Equal(folder, Settings.StandardFolder);
            }
            finally
            {
                RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, server);
                RegServer.SaveUserSetting("Settings", "ConfigFolder", before);
                Directory.Delete(folder, true);
            }
        }
    }
}
