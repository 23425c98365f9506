namespace AlleVia.Common.UserInterfaces.Administrator
{
	/// <summary>
	/// MEF metadata view of the [AdministratorPlugin] attribute.
	/// </summary>
	public interface IAdministratorPluginMetadata
	{
		string Id { get; }
		string Name { get; }
		string Author { get; }
		string Description { get; }
	}
}
