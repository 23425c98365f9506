/*
 * Marks a plug-in resolver as the one for settings plug-ins; it adds no members of its own.
 */
namespace AlleVia.Common.UserInterfaces.Administrator.Settings
{
	public interface ISettingsPluginResolver : IPluginResolver
	{
	}
}
