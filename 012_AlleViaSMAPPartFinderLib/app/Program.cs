using System;
using System.Windows.Forms;

namespace PartFinderAppLib
{
	/// <summary>Starts the stand-alone Part Finder and runs until its window closes.</summary>
	internal static class Program
	{
		[STAThread]
		private static void Main()
		{
			Application.EnableVisualStyles();
			var app = new PartFinderApp();
			app.Start(false);
			Application.Run(app.Form);
		}
	}
}
