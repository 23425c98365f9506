using System;
using System.IO;
using System.Reflection;
using Xunit;

// The tests share the settings, the database connection and WinForms' message loop: one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AlleVia.SMAP.PartFinderLib.Tests
{
    public class HtmlCategoryTests
    {
        /// <summary>
        /// The category list (html.txt) maps escaped branches to HTML/PDF files; other files and
        /// lines without a file are left out. A file named after the last category wins.
        /// </summary>
        [Fact]
        public void CategoryDocumentsAreFoundByBranch()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(dir, "Html"));
            // The list and the folder are read from the settings once; here they point into this test's folder.
            var statics = BindingFlags.NonPublic | BindingFlags.Static;
            typeof(HTMLcategorySet).GetField("htmlCategorySrc", statics).SetValue(null, Path.Combine(dir, "html.txt"));
            typeof(HTMLcategorySet).GetField("htmlFolder", statics).SetValue(null, Path.Combine(dir, "Html"));
            File.WriteAllLines(Path.Combine(dir, "html.txt"), new[] { @"Bolts\sISO\\4017 ; iso4017.pdf", "Nuts;nuts.doc", "Washers" });

            var set = new HTMLcategorySet();
            set.readTXT();

            Assert.Equal("iso4017.pdf", set.HTMLcategory.FindBycatKey(@"Bolts;ISO\4017").filePath);
            Assert.Null(set.HTMLcategory.FindBycatKey("Nuts"));
            Assert.Equal(1, set.HTMLcategory.Count);
            Assert.Equal("", HTMLcategorySet.GetHTMLCatFilePath(@"Bolts\Hex"));
            File.WriteAllText(Path.Combine(dir, "Html", "Hex.htm"), "");
            Assert.EndsWith("Hex.htm", HTMLcategorySet.GetHTMLCatFilePath(@"Bolts\Hex"));
            Directory.Delete(dir, true);
        }
    }
}
