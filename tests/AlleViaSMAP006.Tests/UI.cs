using System;
using System.Linq;
using System.Windows.Forms;

// The tests share the settings, the database connection and WinForms' message loop: one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace AlleVia.SMAP.Controls.Tests
{
	/// <summary>Answers the next modal window (a dialog or a message box) the way a user would.</summary>
	internal static class UI
	{
		public static void Answer(Action<Form> user)
		{
			var timer = new Timer { Interval = 100 };
			timer.Tick += (s, e) =>
			{
				Form f = Application.OpenForms.Cast<Form>().LastOrDefault(x => x.Modal);
				if (f == null) return;
				timer.Dispose();
				user(f);
			};
			timer.Start();
		}

		/// <summary>Clicks the button whose text contains the given text.</summary>
		public static void Click(Form f, string text) =>
			All(f).OfType<Button>().First(b => b.Text.Replace("&", "").Contains(text)).PerformClick();

		public static System.Collections.Generic.IEnumerable<string> Texts(Form f) => All(f).Select(c => c.Text);

		public static Control Find(Control parent, string name) => parent.Controls.Find(name, true)[0];

		private static System.Collections.Generic.IEnumerable<Control> All(Control c) =>
			c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
	}
}
