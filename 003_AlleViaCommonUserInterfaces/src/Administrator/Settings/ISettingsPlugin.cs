namespace AlleVia.Common.UserInterfaces.Administrator.Settings
{
	/// <summary>
	/// An Administrator plug-in that holds settings.
	/// </summary>
	public interface ISettingsPlugin : IAdministratorPlugin
	{
	}
}
