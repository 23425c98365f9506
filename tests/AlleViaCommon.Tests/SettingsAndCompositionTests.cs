/*
 * Checks that SettingsManager writes plain values and control states to a per-user Settings.xml
 * and that a new instance reads them back. The settings test points XDG_CONFIG_HOME at a fresh
 * temp folder before the roaming instance saves. It also checks that CompositionManager fills an
 * [Import] field from an assembly's exports.
 */
using System;
using System.ComponentModel.Composition;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using AlleVia.Common.Composition;
using AlleVia.Common.Persistence;
using Xunit;

namespace AlleVia.Common.Tests
{
    public class SettingsAndCompositionTests
    {
        [Fact]
        public void RoamingValueIsReadBackByANewInstance()
        {
            var home = Path.Combine(Path.GetTempPath(), "common-settings-" + Guid.NewGuid().ToString("N"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home);
            SaveThroughRoaming();
            // The file is written to AlleVia/Settings.xml under the folder that XDG_CONFIG_HOME
            // names.
            Assert.True(File.Exists(Path.Combine(home, "AlleVia", "Settings.xml")));

            var again = new SettingsManager(Environment.SpecialFolder.ApplicationData);
            Assert.Equal("<a>1</a>", again["FormData"]);
            // Control states are stored under Controls_ followed by the form's type name and the
            // path of control names, here Form/pnl/part.
            Assert.Equal("12", again["Controls_System.Windows.Forms.Form/pnl/part"]);
            // An unknown key reads as null instead of throwing.
            Assert.Null(again["Missing"]);

            var form = new Form();
            var part = new SavablePart { Name = "part" };
            var panel = new Panel { Name = "pnl" };
            panel.Controls.Add(part);
            form.Controls.Add(panel);
            // LoadControls walks a tree of the same names and hands each IStateSavable the string
            // stored under its key, so part gets "12" back.
            again.LoadControls(form);
            Assert.Equal("12", part.State);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void SaveThroughRoaming()
        {
            string changed = null;
            // The handler records the name of the last changed property, which shows that setting
            // FormData raises PropertyChanged.
            SettingsManager.Roaming.PropertyChanged += (s, e) => changed = e.PropertyName;
            SettingsManager.Roaming["FormData"] = "<a>1</a>";
            Assert.Equal("FormData", changed);

            var form = new Form();
            var panel = new Panel { Name = "pnl" };
            panel.Controls.Add(new SavablePart { Name = "part", State = "12" });
            form.Controls.Add(panel);
            SettingsManager.Roaming.SaveControls(form);
        }

        /// <summary>
        /// A control whose state is one plain string, which SaveState and LoadState copy out and
        /// in.
        /// </summary>
        private class SavablePart : Control, IStateSavable
        {
            public string State;
            public string SaveState() => State;
            public void LoadState(string OldState) => State = OldState;
        }

        public interface IPart { }

        [Export(typeof(IPart))]
        public class ExportedPart : IPart { }

        public class Host
        {
            [Import]
            public IPart Part;
        }

        [Fact]
        public void ComposesAnExportedPartFromAnAssembly()
        {
            var host = new Host();
            var manager = new CompositionManager(false);
            manager.AddCompositionSource(typeof(ExportedPart).Assembly);
            manager.AddParts(host);
            // Compose runs after the source assembly and the part are added, and sets Host.Part to
            // the ExportedPart found there.
            manager.Compose();
            Assert.IsType<ExportedPart>(host.Part);
        }
    }
}
