/*
 * The constructor gives each test a fresh config folder and a licence server that refuses. Dispose
 * stops the server, restores the earlier ConfigFolder and licence server, and deletes the folder.
 * Dialogs.Answer closes every modal window a start opens and returns its text, so each test
 * compares what the user was told.
 */
using System;
using System.IO;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    /// <summary>
    /// The start of a program of the suite: the licence gate (the stand-in server refuses every
    /// licence), the CAD check and the bug-report log.
    /// </summary>
    [Collection("Settings")]
    public class StartTests : IDisposable
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), "util009-" + Guid.NewGuid().ToString("N"));
        private readonly string configBefore = RegServer.GetUserSetting("Settings", "ConfigFolder", "");
        private readonly string serverBefore = RegServer.GetUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "");
        /// <summary>
        /// Field initializers run before the constructor body, so the server already exists when
        /// its Port is saved as the licence server.
        /// </summary>
        private readonly LicenseServer.RefusingLicenseServer server = new LicenseServer.RefusingLicenseServer(0);

        public StartTests()
        {
            BaseSettings.InititializeSettings();
            BaseSettings.ConfigFolder = folder;
            Assert.True(Settings.SaveSettings());
            RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "localhost:" + server.Port);
        }

        public void Dispose()
        {
            server.Dispose();
            RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, serverBefore);
            RegServer.SaveUserSetting("Settings", "ConfigFolder", configBefore);
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// App records whether Init or Run was called and whether it was disposed, so a test can
        /// see how far the start got.
        /// </summary>
        private class App : I_App
        {
            public bool Ran, Disposed;
            public string AppName => "Test program";
            public System.Windows.Forms.Form MainForm => null;
            public bool UseDB => true;
            public bool UseCAD => false;
            public bool bEdgeSessions => false;
            public void Init() => Ran = true;
            public void Run() => Ran = true;
            public void Dispose() => Disposed = true;
        }

        private class Starter : AppStarter
        {
            public readonly App App = new App();
            public override I_App app => App;
            /// <summary>
            /// The licence is asked for as Part_Finder through lic, and the refusing server turns
            /// it down.
            /// </summary>
            protected override bool GetLicense() => lic.GetLicense(LIC_PRODUCTS.Part_Finder, true);
        }

        [Fact]
        public void AProgramStopsAtTheLicenceGateAndSaysWhy()
        {
            using (Starter starter = new Starter())
            {
                bool started = true;
                var said = Dialogs.Answer(() => started = starter.Start());
                Assert.False(started);
                // The licence is refused before the program runs, yet the starter still disposes
                // it. The one message shown is the LIC_LOCK_FAIL text from LRS_LOAD_SETTINGS_MSGS.
                Assert.False(starter.App.Ran);
                Assert.True(starter.App.Disposed);
                Assert.Equal(new[] { Settings.LRS_LOAD_SETTINGS_MSGS[(int)Settings.LOAD_SETTINGS_RESULT.LIC_LOCK_FAIL] }, said);
            }
        }

        [Fact]
        public void StartCheckWithoutALicenceServerSaysNoneIsSelected()
        {
            // An empty value replaces the server the constructor saved, so StartCheck has no
            // server to ask; Dispose restores the earlier value.
            RegServer.SaveUserSetting(LicenseClient.REG_LICENSE, LicenseClient.REG_LICENSE_SERVER, "");
            bool ok = true;
            var said = Dialogs.Answer(() => ok = AppStarter.StartCheck(new LicenseClient(true), true, true, "Quick DB Loader", LIC_PRODUCTS.CATALOGUES));
            Assert.False(ok);
            Assert.Equal(new[] { LocalLRS.GetStr("strErrorNoServerSelected") }, said);
        }

        [Fact]
        public void BugLogManShowsTheExceptionInTheBugReport()
        {
            // The report shows as one modal window, and the text Dialogs.Answer returns for it
            // holds the exception's message.
            var said = Dialogs.Answer(() => new BugLogMan().Log(new InvalidOperationException("gear ratio out of range")));
            Assert.Single(said);
            Assert.Contains("gear ratio out of range", said[0]);
        }
    }
}
