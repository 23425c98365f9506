/*
 * Describes an options form through read-only getters for its help key, a DotNetBar StyleManager,
 * its WinForms control collection and the languages it offers.
 */
using System.Collections.Generic;

using DevComponents.DotNetBar;

namespace AlleVia.Common.UserInterfaces.DotNetBar
{
	public interface IRibbonBarOptionsForm
	{
		string               HelpKey {get;}

		StyleManager         StyleManager {get;}

		System.Windows.Forms.Control.ControlCollection
		                     Controls {get;}

		IEnumerable<Language>AvailableLanguages {get;}
	}
}
