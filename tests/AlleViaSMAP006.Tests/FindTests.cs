/*
 * Checks FindManagerItem.FindDocumentsInDB on four parts, with and without whole-word matching and
 * case sensitivity. Catalogue.Part saves each part as "<part name>.par", so the file name without
 * its extension identifies each found document.
 */
using System.IO;
using System.Linq;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	public class FindTests
	{
		/// <summary>The part-name search of the Part Finder: a substring, with or without case, or a whole word, also one with braces.</summary>
		[Fact]
		public void FindsDocumentsByPartNameWithAPattern()
		{
			using (var c = new Catalogue())
			{
				c.Part(@"Fasteners\Screws", "Hex bolt M8");
				c.Part(@"Fasteners\Screws", "Hex bolts M10");
				c.Part(@"Fasteners\Nuts", "Nut M8");
				c.Part(@"Fasteners\Nuts", "Nut {0}");
				string[] Found(string q, bool whole, bool cases) =>
					FindManagerItem.FindDocumentsInDB(q, whole, cases).Keys.Select(d => Path.GetFileNameWithoutExtension(d.FilePath)).OrderBy(n => n).ToArray();

				// A substring search: "bolt" matches both "bolt" and "bolts". Without case
				// matching "BOLT" finds the same two parts, and with case matching it finds none.
				// As a whole word, "bol" matches nothing and "bolt" matches only "Hex bolt M8".
				// "{0}" is matched as literal text.
				Assert.Equal(new[] { "Hex bolt M8", "Hex bolts M10" }, Found("bolt", false, false));
				Assert.Equal(new[] { "Hex bolt M8", "Hex bolts M10" }, Found("BOLT", false, false));
				Assert.Empty(Found("BOLT", false, true));
				Assert.Empty(Found("bol", true, false));
				Assert.Equal(new[] { "Hex bolt M8" }, Found("bolt", true, false));
				Assert.Equal(new[] { "Nut {0}" }, Found("{0}", false, false));
			}
		}
	}
}
