using System.Windows.Forms;

namespace AlleVia.Common.Messaging
{
	/// <summary>
	/// Message boxes; the texts of Info and Warning come from LRS (the default text, or else the key, where no
	/// provider has them).
	/// </summary>
	public static class MSG
	{
		public enum Buttons
		{
			OK = MessageBoxButtons.OK,
			YesNo = MessageBoxButtons.YesNo
		}

		public enum Type
		{
			Information,
			Warning,
			Error,
			FATAL
		}

		public static DialogResult Info(string ns, string key, IWin32Window owner = null, string defaultText = null) =>
			Info(Buttons.OK, ns, key, owner, defaultText);

		public static DialogResult Info(Buttons buttons, string ns, string key, IWin32Window owner = null, string defaultText = null) =>
			Show(Type.Information, buttons, LRS.Instance[ns, key, defaultText ?? key], owner);

		public static DialogResult Warning(Buttons buttons, string ns, string key, IWin32Window owner = null, string defaultText = null) =>
			Show(Type.Warning, buttons, LRS.Instance[ns, key, defaultText ?? key], owner);

		public static DialogResult ShowText(Type type, string text) => Show(type, Buttons.OK, text, null);

		private static DialogResult Show(Type type, Buttons buttons, string text, IWin32Window owner)
		{
			// Asked from a worker thread, the box runs on the open forms' thread: Mono's modal loop disables (and
			// repaints) every open form from its own thread, racing that thread's painting.
			Form ui = Application.OpenForms.Count > 0 ? Application.OpenForms[0] : null;
			if (ui != null && ui.InvokeRequired)
				return (DialogResult)ui.Invoke(new System.Func<DialogResult>(() => Show(type, buttons, text, owner)));
			return MessageBox.Show(owner, text, Application.ProductName, (MessageBoxButtons)buttons,
				type == Type.Information ? MessageBoxIcon.Information : type == Type.Warning ? MessageBoxIcon.Warning : MessageBoxIcon.Error);
		}
	}
}
