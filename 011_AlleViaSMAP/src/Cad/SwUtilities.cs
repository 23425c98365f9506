/*
 * Opens a document in SolidWorks through COM and reads the custom properties of each configuration
 * into one member per configuration. The document is closed even when reading fails.
 */
using System;
using System.Linq;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.Base.Unicad
{
	/// <summary>SolidWorks for the wizard: the configurations of a document.</summary>
	public static class SwUtilities
	{
		/// <summary>The configurations of a document, each with its custom properties.</summary>
		public class ConfigurationInfo : Cad.DocumentMembers
		{
			public ConfigurationInfo(string path) : base(path)
			{
			}

			public ConfigurationInfo(ConfigurationInfo source) : base(source)
			{
			}
		}

		public static ConfigurationInfo DocumentConfigurationInfo(string path)
		{
			var sw = (interop.sldWorks.SldWorks)Interaction.CreateObject("SldWorks.Application");
			int errors = 0, warnings = 0;
			var doc = sw.OpenDoc6(path, 0, 0, "", ref errors, ref warnings);
			// A failed open throws with the path and the returned error code.
			if (doc == null)
				throw new InvalidOperationException(path + " (" + errors + ")");
			try
			{
				var info = new ConfigurationInfo(path);
				foreach (string config in (string[])doc.GetConfigurationNames())
				{
					var props = doc.Extension.get_CustomPropertyManager(config);
					// A configuration without custom properties gets an empty list and still
					// becomes a member.
					string[] names = (string[])props.GetNames() ?? new string[0];
					info.Add(config, path, names, names.Select(n => props.Get(n)).ToArray());
				}
				return info;
			}
			finally
			{
				sw.CloseDoc(path);
			}
		}
	}
}
