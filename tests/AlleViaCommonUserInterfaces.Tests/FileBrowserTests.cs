/*
 * Checks that FileBrowser turns read-only while it holds several file names and becomes editable
 * again once the list is emptied.
 */
using AlleVia.Common.UserInterfaces.Primitives;
using Xunit;

namespace AlleVia.Common.UserInterfaces.Tests
{
	public class FileBrowserTests
	{
		[Fact]
		public void ClearingTheNamesLeavesTheBoxEditable()
		{
			using (FileBrowser browser = new FileBrowser())
			{
				browser.Filenames = new[] { "/tmp/a.par", "/tmp/b.par" };
				Assert.True(browser.Readonly);
				browser.Filenames = new string[0];
				Assert.False(browser.Readonly);
			}
		}
	}
}
