using System.Runtime.InteropServices;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.PartFinderLib;

namespace PartFinderAppLib
{
	/// <summary>
	/// The stand-alone Part Finder, which PFCOM starts through the ProgId "PartFinder.Application":
	/// the Part Finder window in CAD mode (ActionCAD), in the licence mode the licence client gives.
	/// </summary>
	[ComVisible(true), ProgId("PartFinder.Application")]
	public class PartFinderApp
	{
		public PFForm Form { get; private set; }

		public void Start(bool keepMinimized)
		{
			LocalLRS.CommonInit();
			Settings.LoadSettings(true);
			PFCore.License = new LicenseClient(true);
			Form = new PFForm();
			Form.ActionControl = new ActionCAD();
			Form.Show(keepMinimized);
		}

		public void Show()
		{
			Form.Show(false);
		}

		public void Quit()
		{
			Form.ExitAppOnClose = true;
			Form.Close();
		}
	}
}
