/*
 * Checks that FormC keeps a main form's bounds and a nested PanelExpandableC's expanded state from
 * one close to the next open, using SettingsManager. It also checks that the title follows a
 * language switch on the ILRSx service. Lrsx adapts LRS to ILRSx with empty recipe methods, and
 * each test first sets the settings folder.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.LangResImpl;
using AlleVia.Common.Persistence;
using AlleVia.Common.UserInterfaces.Controls;
using Xunit;

namespace AlleVia.Common.UserInterfaces.Tests
{
	public class FormStateTests
	{
		/// <summary>
		/// Mono keeps the per-user settings under XDG_CONFIG_HOME: the tests use a folder of their own.
		/// </summary>
		internal static void UseTestSettingsFolder()
		{
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", System.IO.Path.Combine(System.IO.Path.GetTempPath(), "AlleViaCommonUserInterfaces.Tests"));
		}

		public FormStateTests()
		{
			UseTestSettingsFolder();
		}

		/// <summary>
		/// The localization service as the programs hand it to FormC.Initialize.
		/// </summary>
		private class Lrsx : LRS, ILRSx
		{
			public void Reset() { }
			public void AddRecipe(Recipe R) { }
			public void AddRecipe(string R) { }
			public void Save() { Save(true); }
			public new string LangToSymbol(Language lng) => LRS.LangToSymbol(lng);
			public new Language LangFromSymbol(string lngsym) => LRS.LangFromSymbol(lngsym);
			/// <summary>
			/// The lng argument is not passed on, so the lookup uses the service's current
			/// Language.
			/// </summary>
			public string GetStrUncoded(string ns, string id, string property, string defaultValue, Language lng) => this[ns, id, property, defaultValue];
		}

		private class StateForm : FormC
		{
			public readonly PanelExpandableC Panel = new PanelExpandableC { Name = "pnlDetails" };

			public StateForm(ILRSx lrs)
			{
				Name = "StateForm";
				Text = "Window";
				FormType = eFormType.MainForm;
				LRSable = LRSOption.Both;
				ControlC body = new ControlC { Name = "ctlBody" };
				body.Controls.Add(Panel);
				Controls.Add(body);
				// Initialize is called after the name, the LRSable option and the child controls
				// are set. Each form reads from a new SettingsManager over ApplicationData.
				Initialize(lrs, new SettingsManager(Environment.SpecialFolder.ApplicationData), new HelpSettings("", "", "Tests", "", false));
			}
		}

		[Fact]
		public void StateIsKeptFromCloseToNextOpenAndTheTitleFollowsTheLanguage()
		{
			Lrsx lrs = new Lrsx();
			// Only a German text is given, so in the starting language the title stays "Window".
			lrs.AddProvider(new ResourceProvider(new[] { typeof(StateForm).Namespace }, new[] { "[de]\nStateForm=Fenster" }), null);
			using (StateForm form = new StateForm(lrs))
			{
				form.Show();
				form.Bounds = new Rectangle(40, 50, 420, 330);
				form.Panel.Expanded = false;
				// Closing stores the bounds and the panel state, which the second form gets back
				// when it is shown.
				form.Close();
			}
			using (StateForm form = new StateForm(lrs))
			{
				form.Show();
				Assert.Equal(new Rectangle(40, 50, 420, 330), form.Bounds);
				Assert.False(form.Panel.Expanded);
				Assert.Equal("Window", form.Text);

				// Changing Language on the service retitles the open form at once.
				lrs.Language = Language.German;
				Assert.Equal("Fenster", form.Text);
			}
		}
	}
}
