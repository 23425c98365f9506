using System.Collections.Generic;
using System.Windows.Forms;

namespace AlleVia.SMAP.Base
{
	/// <summary>
	/// Reports the keys pressed in the registered windows (or their child controls) through KeyDown.
	/// The hook is a message filter of this program's message loop, set by HookKeyboard.
	/// </summary>
	public class KeyboardHandling : IMessageFilter
	{
		private const int WM_KEYDOWN = 0x100;

		/// <summary>
		/// Shift holds the modifiers as 1 (Shift), 2 (Ctrl) and 4 (Alt); hWnd is the registered window.
		/// </summary>
		public delegate void KeyDownEventHandler(int KeyCode, int Shift, long hWnd);
		public event KeyDownEventHandler KeyDown;

		private readonly List<int> xAppHWnds = new List<int>();
		private bool xHooked;

		public void RegisterAppHWnd(int hWnd)
		{
			if (!xAppHWnds.Contains(hWnd))
				xAppHWnds.Add(hWnd);
		}

		public void UnregisterAppHWnd(int hWnd)
		{
			xAppHWnds.Remove(hWnd);
		}

		public void HookKeyboard()
		{
			if (!xHooked)
				Application.AddMessageFilter(this);
			xHooked = true;
		}

		public void UnhookKeyboard()
		{
			if (xHooked)
				Application.RemoveMessageFilter(this);
			xHooked = false;
		}

		/// <summary>
		/// Never swallows the message; a key in an unregistered window is not reported.
		/// </summary>
		public bool PreFilterMessage(ref Message m)
		{
			if (m.Msg != WM_KEYDOWN)
				return false;
			Control ctl = Control.FromChildHandle(m.HWnd);
			while (ctl != null && !xAppHWnds.Contains(ctl.Handle.ToInt32()))
				ctl = ctl.Parent;
			if (ctl != null && KeyDown != null)
				KeyDown(m.WParam.ToInt32(), (int)Control.ModifierKeys >> 16, ctl.Handle.ToInt64());
			return false;
		}
	}
}
