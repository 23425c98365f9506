/*
 * Drives ctrInstallLibraries the way a user would. The tests build password-protected catalogue
 * zips in a temp source folder, set the source and target folders, tick DIN and the chosen
 * libraries, click Install and collect the text of each message box. A catalogue zip holds a .lis
 * list of parts, the part files and inner previews and navigation zips. The tests check the
 * installed folders and the messages for a repeat install, a zip in a subfolder, a wrong password
 * and missing inner zips. Each test works under its own temp root, which Dispose removes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Administrator.Library;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.Common.UserInterfaces.Primitives;
using DevComponents.DotNetBar;
using Ionic.Zip;
using Xunit;

namespace AlleVia.Common.UserInterfaces.Tests
{
	public class InstallLibrariesTests : IDisposable
	{
		/// <summary>
		/// The catalogue password the control names.
		/// </summary>
		private const string Password = "CATALOG-ZIP-PASSWORD";
		private const string Catalogue = "001-Fasteners-DIN-V2.80";
		/// <summary>
		/// The Guid makes the root different for each test instance.
		/// </summary>
		private readonly string root = Path.Combine(Path.GetTempPath(), "ctrInstallLibraries-" + Guid.NewGuid());
		private readonly string source, target;

		public InstallLibrariesTests()
		{
			source = Directory.CreateDirectory(Path.Combine(root, "source")).FullName;
			target = Directory.CreateDirectory(Path.Combine(root, "target")).FullName;
		}

		public void Dispose()
		{
			Directory.Delete(root, true);
		}

		[Fact]
		public void CatalogueIsInstalledIntoPartsPreviewAndNavigationFolders()
		{
			WriteCatalogue(source, Password);

			// "#Finished" is the box that ends every run, so a clean install shows nothing else.
			Assert.Equal(new[] { "#Finished" }, Install());
			// The parts land in a folder named with the catalogue's version, V2.80, under
			// Parent_Parts.
			string parts = Path.Combine(target, "3D-Standard_Parts_V2.80", "Parent_Parts");
			Assert.Equal(new[] { "part1.par", "part2.par" }, Directory.GetFiles(parts).Select(Path.GetFileName).OrderBy(f => f));
			// Ordinal order puts "PrevUpList.xml" first because 'P' sorts before 'p'; a culture
			// comparison would put "part1.jpg" first.
			Assert.Equal(new[] { "PrevUpList.xml", "part1.jpg" }, Directory.GetFiles(Path.Combine(target, "Previews")).Select(Path.GetFileName).OrderBy(f => f, StringComparer.Ordinal));
			// The navigation file is named after the first three characters of the catalogue name,
			// 001.
			Assert.Equal(new[] { "001.xml" }, Directory.GetFiles(Path.Combine(target, "Navigation")).Select(Path.GetFileName));

			// Installing the same version again asks first; the question is not answered Yes.
			Assert.Equal(new[] { "wizCatalogIsInstalled", "#Finished" }, Install());
		}

		[Fact]
		public void CatalogueOutsideTheSourceFolderAndWrongPasswordAreReported()
		{
			WriteCatalogue(Directory.CreateDirectory(Path.Combine(source, "sub")).FullName, Password);
			// A zip in a subfolder is not found; the message shows the name pattern searched for.
			Assert.Equal(new[] { "These files could not be found:\n\r001-Fasteners-DIN-V#.zip", "#Finished" }, Install());

			string zip = WriteCatalogue(source, "not the password");
			// With the wrong password nothing is installed, not even the Previews folder.
			Assert.Equal(new[] { "Installing standard parts failed!\n\rzip: " + zip + "\n\rerror: Wrong password", "#Finished" }, Install());
			Assert.False(Directory.Exists(Path.Combine(target, "Previews")));
		}

		[Fact]
		public void CatalogueWithoutPreviewsStillGetsItsNavigation()
		{
			WriteCatalogue(source, Password, false);

			Assert.Equal(new[] { "#Finished" }, Install());
			Assert.Equal(new[] { "001.xml" }, Directory.GetFiles(Path.Combine(target, "Navigation")).Select(Path.GetFileName));
		}

		[Fact]
		public void CatalogueWithoutNavigationLeavesTheNextCatalogueInstalled()
		{
			// The first catalogue's navigation zip is named other2.zip, yet the 002 catalogue is
			// still installed, and only 002.xml ends up in Navigation.
			WriteCatalogue(source, Password, true, Catalogue, false);
			WriteCatalogue(source, Password, true, "002-Bearings-DIN-V2.80");

			// Bearings stays ticked along with DIN fasteners because it is named here.
			Assert.Equal(new[] { "#Finished" }, Install("chk002Bearings"));
			Assert.Equal(new[] { "002.xml" }, Directory.GetFiles(Path.Combine(target, "Navigation")).Select(Path.GetFileName));
		}

		/// <summary>
		/// A catalogue as the control expects it: the list of parts (.lis), the parts, and inner
		/// archives with the previews and the navigation.
		/// </summary>
		private static string WriteCatalogue(string folder, string password, bool previews = true, string name = Catalogue, bool navigation = true)
		{
			string path = Path.Combine(folder, name + ".zip");
			// Inner zips are passed as byte arrays and stored as they are. Renaming one to
			// other.zip or other2.zip makes the control treat that part of the catalogue as
			// missing.
			File.WriteAllBytes(path, Zip(password,
				name + ".lis", "<files><file><f1>part1.par</f1><f2>part2.par</f2></file></files>",
				"parts/part1.par", "1", "parts/part2.par", "2",
				previews ? "previews.zip" : "other.zip", Zip(null, "part1.jpg", "jpg", "PrevUpList.xml", "<list />"),
				navigation ? "navigation.zip" : "other2.zip", Zip(null, "nav/" + name.Substring(0, 3) + ".xml", "<nav />")));
			return path;
		}

		private static byte[] Zip(string password, params object[] namesAndContents)
		{
			using (ZipFile zip = new ZipFile { Password = password })
			using (MemoryStream stream = new MemoryStream())
			{
				// Arguments come in pairs: an entry name, then its content as a byte array or as a
				// string stored as UTF-8.
				for (int i = 0; i < namesAndContents.Length; i += 2)
					zip.AddEntry((string)namesAndContents[i], namesAndContents[i + 1] as byte[] ?? Encoding.UTF8.GetBytes((string)namesAndContents[i + 1]));
				zip.Save(stream);
				return stream.ToArray();
			}
		}

		/// <summary>
		/// Installs DIN fasteners, and the other libraries given, from source into target as a user
		/// does, and returns the texts of the message boxes the control shows, closing each one.
		/// </summary>
		private List<string> Install(params string[] libraries)
		{
			List<string> texts = new List<string>();
			// Holds the boxes already read, since a closed box may still be listed in OpenForms on
			// the next tick.
			HashSet<Form> answered = new HashSet<Form>();
			using (FormC form = new FormC())
			using (System.Windows.Forms.Timer answer = new System.Windows.Forms.Timer { Interval = 20 })
			{
				ctrInstallLibraries control = new ctrInstallLibraries();
				form.Controls.Add(control);
				form.Show();
				((FolderBrowser)control.Controls["flbBrowseSource"]).Folder = source;
				((FolderBrowser)control.Controls["flbBrowseTarget"]).Folder = target;
				// Every library checkbox not named in libraries is unticked before install.
				SubItemsCollection library = ((ItemPanel)control.Controls["ipnlLibrary"]).Items;
				foreach (string other in new[] { "chk002Bearings", "chk003Pins", "chk004Profiles", "chk009PlantDesing" }.Except(libraries))
					((CheckBoxItem)library[other]).Checked = false;
				((CheckBoxItem)((ItemPanel)control.Controls["ipnlStandards"]).Items["chkDIN"]).Checked = true;
				SubItemsCollection bar = ((Bar)control.Controls["barLibrary"]).Items;
				// The boxes run modally on this thread, so a timer, which ticks inside their loop, answers them.
				answer.Tick += delegate
				{
					// Boxes are matched by the type name MessageBoxForm. HashSet.Add inside the
					// predicate both marks a box and skips the ones already read.
					Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm" && answered.Add(f));
					if (box == null)
						return;
					// The text comes from the box's private msgbox_text field by reflection.
					// Closing the box lets its modal loop return so the install goes on.
					texts.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(box));
					box.Close();
				};
				answer.Start();
				bar["btnInstall"].RaiseClick();

				// Waits up to 60 seconds for "#Finished", for the progress circle to stop and for
				// the control to be enabled again. On timeout, the failure message lists the texts
				// collected so far.
				DateTime end = DateTime.Now.AddSeconds(60);
				while (!texts.Contains("#Finished") || ((CircularProgressItem)bar["circProgress"]).IsRunning || !control.Enabled)
				{
					Assert.True(DateTime.Now < end, string.Join(" | ", texts));
					// DoEvents keeps the timer and the control's own messages running on this
					// thread between short sleeps.
					Application.DoEvents();
					Thread.Sleep(20);
				}
			}
			return texts;
		}
	}
}
