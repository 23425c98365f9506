using System;
using System.IO;
using AlleVia.SMAP.Base;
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
            // The list and the folder are read from the settings once: those of a program whose settings name no HTML folder.
            Settings.SMAPFolder = dir;
            Settings.HTMLFolder = "";
            typeof(HTMLcategorySet).TypeInitializer.Invoke(null, null);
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
