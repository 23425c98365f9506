using System;

namespace AlleVia.SMAP.Base
{
	/// <summary>
	/// A window of another program (such as the CAD main window) as owner of a form.
	/// </summary>
	public class WindowWrapper : System.Windows.Forms.IWin32Window
	{
		private readonly IntPtr xHandle;

		public WindowWrapper(IntPtr Handle)
		{
			xHandle = Handle;
		}

		public IntPtr Handle
		{
			get { return xHandle; }
		}
	}
}
