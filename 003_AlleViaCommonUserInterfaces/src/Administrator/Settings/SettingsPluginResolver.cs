using System;
using AlleVia.Common.Composition;

namespace AlleVia.Common.UserInterfaces.Administrator.Settings
{
	/// <summary>
	/// Resolves the exported settings plug-ins of type T.
	/// </summary>
	public class SettingsPluginResolver<T> : PluginResolver<T, IAdministratorPluginMetadata>, ISettingsPluginResolver where T : ISettingsPlugin
	{
		internal SettingsPluginResolver(Action<CompositionManager> compositionSourcesLoader)
			: base(compositionSourcesLoader)
		{
		}
	}
}
