/*
 * Exercises LRS text lookup, where providers are built from text split into per-language sections
 * and the indexer takes a namespace, an id, a default and optionally a language. It also covers
 * the LanguageChanged event and a recipe that maps one language onto another. Other tests cover
 * CommonColorsHelper, which parses and names colours through the shared Singleton<LRS>, and
 * LangRes, which applies translations on EndInit to the controls marked with SetLRSable.
 */
using System.Windows.Forms;
using AlleVia.Common.Controls;
using AlleVia.Common.LangResImpl;
using Xunit;

namespace AlleVia.Common.Tests
{
    public class LocalizationTests
    {
        /// <summary>
        /// The resource is named "Test.Ns-STRINGS"; lookups under namespace "Test.Ns" find it,
        /// while "Other.Ns" gets only the default.
        /// </summary>
        private static ResourceProvider Provider(string text) => new ResourceProvider(new[] { "Test.Ns-STRINGS" }, new[] { text });

        [Fact]
        public void LooksTextUpThroughAProviderElseGivesTheDefault()
        {
            var lrs = new LRS();
            // The first section ends its lines with \r\n and the second with \n, and both lookups
            // succeed, so either line ending is read.
            lrs.AddProvider(Provider("[en]\r\nhello=Hello\n[cs]\nhello=Ahoj"));
            Assert.Equal("Hello", lrs["Test.Ns", "hello", "#hello"]);
            // An id the provider lacks returns the given default text unchanged.
            Assert.Equal("#bye", lrs["Test.Ns", "bye", "#bye"]);
            Assert.Equal("#hello", lrs["Other.Ns", "hello", "#hello"]);
            Assert.Equal("Ahoj", lrs["Test.Ns", "hello", "#hello", Language.Czech]);
        }

        [Fact]
        public void SwitchingTheLanguageRaisesTheEventAndLookupsFollow()
        {
            var lrs = new LRS();
            lrs.AddProvider(Provider("[en]\nhello=Hello\n[cs]\nhello=Ahoj"));
            int raised = 0;
            lrs.LanguageChanged += (s, e) => raised++;
            lrs.Language = Language.Czech;
            // Setting the same language a second time does not raise the event again, so the count
            // stays at 1.
            lrs.Language = Language.Czech;
            Assert.Equal(1, raised);
            Assert.Equal("Ahoj", lrs["Test.Ns", "hello", "#hello"]);
        }

        [Fact]
        public void RecipeFallsBackToAnotherLanguage()
        {
            var lrs = new LRS { Language = Language.German };
            lrs.AddProvider(Provider("[en]\nhello=Hello"));
            // The first provider has no German section, and the second comes with the recipe
            // de=en. A German lookup therefore gets "Hi" from the second provider's English text,
            // not "Hello" from the first.
            lrs.AddProvider(Provider("[en]\nhello=Hi"), Recipe.Load("de=en"));
            Assert.Equal("Hi", lrs["Test.Ns", "hello", "#hello"]);
        }

        [Fact]
        public void CommonColorsHelperParsesAndNamesColoursThroughLrs()
        {
            // The text is added to the shared Singleton<LRS> instance, which CommonColorsHelper
            // uses, so it stays registered on that instance after the test.
            Singleton<LRS>.Instance.AddProvider(new ResourceProvider(new[] { "AlleVia.Common.Base" }, new[] { "[en]\nc_Red=Rouge" }));
            // "rouge" matches the localized "Rouge" without regard to case, and "[50%]" sets alpha
            // to 0.5. Once alpha is put back to 1, the colour equals Red.
            CommonColor red = CommonColorsHelper.Parse("rouge [50%]");
            Assert.True(new CommonColor(red, 1f) == CommonColor.Red);
            Assert.Equal(0.5f, red.A);
            Assert.Equal("Rouge", CommonColorsHelper.GetName(CommonColor.Red));
            // Blue has no text in the provider, so its name comes back as the key c_Blue itself.
            Assert.Equal("c_Blue", CommonColorsHelper.GetName(CommonColor.Blue));
            Assert.False(CommonColorsHelper.Parse("no colour").IsValid());
        }

        [Fact]
        public void LangResLocalizesOnlyLrsableComponents()
        {
            Singleton<LRS>.Instance.AddProvider(new ResourceProvider(new[] { "Test.Form" }, new[] { "[en]\nDlg.lblA=Translated A\nDlg.lblB=Translated B" }));
            var a = new Label { Name = "lblA", Text = "A" };
            var b = new Label { Name = "lblB", Text = "B" };
            // CallInEndInit makes EndInit apply the texts, looked up by ControlClass and control
            // name joined with a dot, as in Dlg.lblA.
            var res = new LangRes { ControlClass = "Dlg", Namespace = "Test.Form", CallInEndInit = true };
            res.SetLRSable(a, LRSOption.Yes);
            // Unlrsable keeps "B", even though a translation for Dlg.lblB exists.
            res.SetLRSable(b, LRSOption.Unlrsable);
            // lblC has no translation and starts with the empty text a new Label has.
            var c = new Label { Name = "lblC" };
            res.SetLRSable(c, LRSOption.Yes);
            res.EndInit();
            Assert.Equal("Translated A", a.Text);
            Assert.Equal("B", b.Text);
            // A text set after a run (here by the owner) is not put back to the empty one of the designer.
            c.Text = "Set later";
            res.EndInit();
            Assert.Equal("Set later", c.Text);
        }
    }
}
