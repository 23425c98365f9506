using System.Collections.Generic;

namespace AlleVia.Common.LangResImpl
{
	/// <summary>
	/// Texts held in string resources. Each resource serves the namespace of its name up to an optional "-" suffix
	/// ("AlleVia.Common.UserInterfaces-STRINGS" serves "AlleVia.Common.UserInterfaces"); its text has a "[symbol]"
	/// line for each language (see LRS.LangToSymbol) followed by "key=text" lines. Missing resources are skipped.
	/// </summary>
	public class ResourceProvider : ILRSProvider
	{
		private readonly Dictionary<string, string> _texts = new Dictionary<string, string>();

		public ResourceProvider(string[] names, string[] texts)
		{
			for (int i = 0; i < names.Length; i++)
			{
				if (texts[i] == null) continue;
				var ns = names[i].Split('-')[0];
				var symbol = "";
				foreach (var raw in texts[i].Split('\n'))
				{
					var line = raw.TrimEnd('\r');
					var eq = line.IndexOf('=');
					if (line.StartsWith("[") && line.EndsWith("]")) symbol = line.Substring(1, line.Length - 2);
					else if (eq > 0) _texts[ns + "|" + symbol + "|" + line.Substring(0, eq).Trim()] = line.Substring(eq + 1);
				}
			}
		}

		public string GetString(string ns, string key, Language lang) => _texts.TryGetValue(ns + "|" + LRS.LangToSymbol(lang) + "|" + key, out var text) ? text : null;
	}
}
