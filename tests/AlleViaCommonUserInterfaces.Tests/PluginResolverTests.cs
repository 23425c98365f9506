/*
 * Checks that PluginResolver finds the IAdministratorPlugin in this test assembly, along with the
 * Id and Author of its AdministratorPlugin attribute as metadata.
 */
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Administrator;
using Xunit;

namespace AlleVia.Common.UserInterfaces.Tests
{
	/// <summary>
	/// The first attribute argument becomes Metadata.Id, and the named Author becomes
	/// Metadata.Author.
	/// </summary>
	[AdministratorPlugin("TestPlugin", Author = "Tests")]
	public class TestPlugin : IAdministratorPlugin
	{
		public string GUID => "1F0C3A52-2E1A-4A7B-9C33-6B0D7A1E2F10";
		public string Name => "Test";
		public string Description => "";
		public Image Image => null;
		public Padding ControlPadding => Padding.Empty;
		public int Order => 1;
		public Control UserControl => null;
		public bool IsDirty => false;
		public void Initialize() { }
	}

	public class PluginResolverTests
	{
		[Fact]
		public void ResolverFindsTheExportedPluginWithItsMetadata()
		{
			// The callback adds this assembly as a composition source, and Single fails unless
			// exactly one plugin is resolved.
			IPluginResolver resolver = PluginResolver.ResolveAdministratorPlugins(m => m.AddCompositionSource(typeof(TestPlugin).Assembly));

			var plugin = resolver.GetResolvedPlugins().Single();
			Assert.Equal("TestPlugin", plugin.Metadata.Id);
			Assert.Equal("Tests", plugin.Metadata.Author);
			Assert.IsType<TestPlugin>(plugin.Value);
		}
	}
}
