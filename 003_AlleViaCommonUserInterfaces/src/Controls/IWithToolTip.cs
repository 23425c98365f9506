/*
 * Exposes a settable tooltip string and an event for announcing changes to it.
 */
using System;

namespace AlleVia.Common.UserInterfaces.Controls
{
	public interface IWithToolTip
	{
		event EventHandler ToolTipCChanged;

		string ToolTipC
		{
			get;
			set;
		}
	}
}
