/*
 * Checks that StyleOptionButton stores the chosen theme and interface language in the per-user
 * settings, and that a new button shows the stored language as checked.
 */
using System;
using System.Windows.Forms;
using AlleVia.Common.Persistence;
using AlleVia.Common.UserInterfaces.DotNetBar;
using DevComponents.DotNetBar;
using Xunit;

namespace AlleVia.Common.UserInterfaces.Tests
{
	public class StyleOptionsTests
	{
		public StyleOptionsTests()
		{
			FormStateTests.UseTestSettingsFolder();
		}

		private static StyleOptionButton Options(Form form)
		{
			StyleOptionButton options = new StyleOptionButton();
			options.Initialize(form, new StyleManager(), new[] { Language.English, Language.German });
			return options;
		}

		[Fact]
		public void ThemeAndLanguageAreKeptInTheSettingsAndReadBack()
		{
			SettingsManager file = new SettingsManager(Environment.SpecialFolder.ApplicationData);
			// Both keys are cleared and saved first, so the values read later can only come from
			// this test's choices.
			file["AppTheme"] = file["UserInterfaceLanguage"] = null;
			file.Save();
			using (Form form = new Form())
			{
				StyleOptionButton options = Options(form);
				((ButtonItem)options.SubItems["btnLanguage"].SubItems["btnLngGerman"]).Checked = true;
				options.SubItems["btnTheme"].SubItems["btnThemeOffice2013"].RaiseClick();

				file = new SettingsManager(Environment.SpecialFolder.ApplicationData);
				// The theme is stored as the integer value of eStyle and the language by its enum
				// name.
				Assert.Equal(((int)eStyle.Office2013).ToString(), file["AppTheme"]);
				Assert.Equal("German", file["UserInterfaceLanguage"]);
				// A second button over the same form reads the stored language back and checks
				// German.
				Assert.True(((ButtonItem)Options(form).SubItems["btnLanguage"].SubItems["btnLngGerman"]).Checked);
			}
		}
	}
}
