using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace AlleVia.SMAP.Base
{
	/// <summary>
	/// Keeps the state of forms and controls between runs in the user's settings (RegServer): a
	/// check box its Checked, a text box its Text, a form its bounds and window state, any other
	/// control its size. The key is the control's name plus an optional suffix, under the project
	/// name (the application name when none is given).
	/// </summary>
	public static class FormSet
	{
		public static string AppProductName;
		public static Icon AppIcon;

		public static void SaveIt(string projName, string key, string value)
		{
			RegServer.SaveUserSetting(projName, key, value);
		}

		public static string GetIt2(string projName, string key, string defaultValue)
		{
			return RegServer.GetUserSetting(projName, key, defaultValue);
		}

		public static void GetIt(string projName, string key, ref string value)
		{
			value = GetIt2(projName, key, value);
		}

		public static bool SetExist(object ctrl, string projName = null, string suffix = "")
		{
			return GetIt2(projName ?? Branding.AppName, KeyOf(ctrl, suffix), null) != null;
		}

		public static void SaveSet(object ctrl, string projName = null, string suffix = "")
		{
			string state;
			switch (ctrl)
			{
				case CheckBox chk: state = chk.Checked.ToString(); break;
				case DevComponents.DotNetBar.CheckBoxItem item: state = item.Checked.ToString(); break;
				case TextBoxBase txt: state = txt.Text; break;
				case Form frm:
					Rectangle r = frm.WindowState == FormWindowState.Normal ? frm.Bounds : frm.RestoreBounds;
					state = string.Join(";", r.X, r.Y, r.Width, r.Height, (int)frm.WindowState);
					break;
				case Control c: state = c.Width + ";" + c.Height; break;
				default: return;
			}
			SaveIt(projName ?? Branding.AppName, KeyOf(ctrl, suffix), state);
		}

		/// <summary>Applies a saved state; doScale scales a saved size by the screen ratio.</summary>
		public static void GetSet(object ctrl, string projName = null, string suffix = "", bool doScale = false)
		{
			string state = GetIt2(projName ?? Branding.AppName, KeyOf(ctrl, suffix), null);
			if (state == null)
				return;
			double rx = doScale ? Utils.GetScreenRatioX2() : 1, ry = doScale ? Utils.GetScreenRatioY2() : 1;
			switch (ctrl)
			{
				case CheckBox chk: chk.Checked = Convert.ToBoolean(state); break;
				case DevComponents.DotNetBar.CheckBoxItem item: item.Checked = Convert.ToBoolean(state); break;
				case TextBoxBase txt: txt.Text = state; break;
				case Form frm:
					int[] v = Array.ConvertAll(state.Split(';'), s => int.Parse(s, CultureInfo.InvariantCulture));
					frm.StartPosition = FormStartPosition.Manual;
					frm.Bounds = new Rectangle(v[0], v[1], (int)(v[2] * rx), (int)(v[3] * ry));
					frm.WindowState = (FormWindowState)v[4] == FormWindowState.Minimized ? FormWindowState.Normal : (FormWindowState)v[4];
					break;
				case Control c:
					int[] s2 = Array.ConvertAll(state.Split(';'), s => int.Parse(s, CultureInfo.InvariantCulture));
					c.Size = new Size((int)(s2[0] * rx), (int)(s2[1] * ry));
					break;
			}
		}

		private static string KeyOf(object ctrl, string suffix)
		{
			return (ctrl is Control c ? c.Name : ((ToolStripItem)ctrl).Name) + suffix;
		}
	}
}
