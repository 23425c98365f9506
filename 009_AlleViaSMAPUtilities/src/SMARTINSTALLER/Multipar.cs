/*
 * Pairs an import file name with a GUID dictionary; UpgradeCommand.Process sets a full source file
 * path and maps each GUID to itself.
 */
using System.Collections.Generic;

namespace AlleVia.SMAP.Utilities.SMARTINSTALLER
{
	public class Multipar
	{
		private string _Name;

		private Dictionary<string, string> _GUIDs = new Dictionary<string, string>();

		public string Name
		{
			get
			{
				return _Name;
			}
			set
			{
				_Name = value;
			}
		}

		public Dictionary<string, string> GUIDs
		{
			get
			{
				return _GUIDs;
			}
			set
			{
				_GUIDs = value;
			}
		}
	}
}
