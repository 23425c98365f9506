/*
 * Tests for the Administrator program and its standard-parts settings panel. Two tests run the
 * program's entry point by reflection, with the console captured, and check its output and the
 * folders and settings it writes. The others build the plugin's panel, type into its named child
 * controls and call its private methods by reflection. All tests share the static BaseSettings:
 * the constructor sets CADType, and each test calls InititializeSettings and then sets
 * ConfigFolder before building a panel. Each test instance gets its own temp root, which Dispose
 * deletes.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Administrator;
using AlleVia.SMAP.Base;
using AlleVia.StdParts.Settings;
using Xunit;

namespace AlleVia.PartsManagement.Administrator.Tests
{
	public class AdministratorTests : IDisposable
	{
		/// <summary>
		/// xUnit makes a new instance for every test, so each test gets its own root. The folder is
		/// not created here, because one test asserts that it never appears.
		/// </summary>
		private readonly string root = Path.Combine(Path.GetTempPath(), "Administrator-" + Guid.NewGuid());

		public AdministratorTests()
		{
			// The machine's CAD, which the installer registers.
			BaseSettings.CADType = (int)AlleVia.Common.Streams.CAD_TYPE.UCCT_SOLIDEDGE;
		}

		public void Dispose()
		{
			// Checking first is needed because a test that fails its arguments leaves no root to
			// delete.
			if (Directory.Exists(root)) Directory.Delete(root, true);
		}

		/// <summary>
		/// Starts the program with the given command line and returns what it printed.
		/// </summary>
		private static string Start(params string[] args)
		{
			StringWriter output = new StringWriter();
			TextWriter console = Console.Out;
			// Restoring the console in the finally block means a program that throws does not
			// leave later tests writing into this StringWriter.
			Console.SetOut(output);
			try
			{
				// Main's string[] is passed as the single element of the argument array that
				// Invoke expects.
				Assembly.Load("AlleVia.PartsManagement.Administrator").EntryPoint.Invoke(null, new object[] { args });
			}
			finally
			{
				Console.SetOut(console);
			}
			// Removing carriage returns lets the expected text use "\n" whatever newline the
			// program writes.
			return output.ToString().Replace("\r", "");
		}

		[Fact]
		public void SilentModeCreatesTheFolderTreeAndTheSettingsFile()
		{
			// Silent mode prints nothing when it succeeds. The /ver value 20.10 reappears in the
			// name of the parts folder checked below.
			Assert.Equal("", Start("/s", "/spf", root, "/ver", "20.10"));

			string parts = Path.Combine(root, "Standard parts");
			foreach (string folder in new[] { Path.Combine(parts, "3D-Standard_Parts_V20.10", "Parent_Parts"), Path.Combine(parts, "Navigation"),
				Path.Combine(parts, "Previews"), Path.Combine(parts, "Previews2"), Path.Combine(root, "Working folder"), Path.Combine(root, "HTML") })
				Assert.True(Directory.Exists(folder), folder);
			// Reading the base settings again proves that the run saved root as the configuration
			// folder.
			BaseSettings.InititializeSettings();
			Assert.Equal(root, BaseSettings.ConfigFolder);
			Assert.Equal(Settings.LOAD_SETTINGS_RESULT.OK, Settings.LoadSettings(true));
			Assert.Equal(parts, Settings.StandardFolder);
		}

		[Fact]
		public void SilentModeReportsMissingArgumentsAndWritesNothing()
		{
			// With "/spf" and no value, three lines come out in this order: the value error, then
			// each mandatory argument it still lacks.
			Assert.Equal("missing value for argument /spf\nMissing mandatory argument /s\nMissing mandatory argument /spf\n", Start("/spf"));
			Assert.Equal("Missing mandatory argument /s\n", Start("/spf", root));
			// Neither failing run may create the root folder.
			Assert.False(Directory.Exists(root));
		}

		[Fact]
		public void SavedSettingsAreShownOnTheNextStartAndAMissingFolderIsRefused()
		{
			BaseSettings.InititializeSettings();
			BaseSettings.ConfigFolder = root;
			IAdministratorPlugin plugin = new StdPartsAdminPlugin();
			Control panel = plugin.UserControl;
			// The configuration folder does not exist: nothing is loaded.
			Assert.Equal("", Text(panel, "txtPartsFolder"));

			string parts = Path.Combine(root, "parts");
			Find(panel, "txtSmapFolder").Text = root;
			Find(panel, "txtPartsFolder").Text = parts;
			Find(panel, "txtWorkingFolder").Text = Path.Combine(root, "work");
			// Typing into the text boxes marks the plugin dirty, and saving must clear the flag.
			Assert.True(plugin.IsDirty);
			Call(panel, "SaveSettings");
			Assert.False(plugin.IsDirty);
			// With no version given on this path, the saved tree uses the folder name V19.00.
			Assert.True(Directory.Exists(Path.Combine(parts, "3D-Standard_Parts_V19.00", "Parent_Parts")));

			// A new start reads the folder the save registered.
			BaseSettings.InititializeSettings();
			plugin = new StdPartsAdminPlugin();
			panel = plugin.UserControl;
			Assert.Equal(root, Text(panel, "txtSmapFolder"));
			Assert.Equal(parts, Text(panel, "txtPartsFolder"));
			// After reloading, the part-name combo is expected to show the name of
			// StdProperties[5].
			Assert.Equal(AlleVia.SMAP.Document.Cache.StdProperties[5].Name, Text(panel, "cmbPartName"));
			Assert.False(plugin.IsDirty);

			BaseSettings.ConfigFolder = Path.Combine(root, "missing");
			// For a configuration folder that does not exist, LoadSettings returns false and
			// leaves the values already shown in the panel.
			Assert.False((bool)Call(panel, "LoadSettings"));
			Assert.Equal(parts, Text(panel, "txtPartsFolder"));
		}

		[Fact]
		public void TeamcenterLeavesTheHiddenWorkingFolderUnchecked()
		{
			BaseSettings.InititializeSettings();
			BaseSettings.ConfigFolder = root;
			Control panel = new StdPartsAdminPlugin().UserControl;
			// SelectedPlatform is not public, so it is set by reflection. With Teamcenter
			// selected, an empty working folder still passes validation.
			panel.GetType().GetProperty("SelectedPlatform", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(panel, Settings.ETargetPlatform.Teamcenter);
			Find(panel, "txtWorkingFolder").Text = "";
			Assert.True((bool)Call(panel, "ValidateWorkingFolder"));
		}

		/// <summary>
		/// Single throws when the name matches no control or several, so a renamed control fails
		/// the test here.
		/// </summary>
		private static Control Find(Control panel, string name) => panel.Controls.Find(name, true).Single();

		private static string Text(Control panel, string name) => Find(panel, name).Text;

		/// <summary>
		/// Only non-public instance methods with no parameters can be called this way. For any
		/// other method GetMethod returns null and the call throws.
		/// </summary>
		private static object Call(Control panel, string method) =>
			panel.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(panel, null);
	}
}
