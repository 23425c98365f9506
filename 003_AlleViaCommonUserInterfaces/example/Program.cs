using System;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Administrator.Library;
using AlleVia.Common.UserInterfaces.Controls;

/// <summary>
/// Example host of the Administrator's install-libraries control, which no program of the suite
/// hosts: a FormC holding the control.
/// </summary>
static class Program
{
	[STAThread]
	static void Main()
	{
		FormC form = new FormC { Text = "Install libraries", ClientSize = new Size(776, 480) };
		form.Controls.Add(new ctrInstallLibraries { Dock = DockStyle.Fill });
		Application.Run(form);
	}
}
