/*
 * Drives the part editor as a user would: Dialogs.On acts on the EditorForm once app.Edit shows
 * it, and answers any message box on the way. Each change is then checked by reading the file back
 * through SMAPInfo and PropMan, not through the editor's own objects.
 */
using System.Linq;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.PartEditor;
using Xunit;

namespace AlleVia.SMAP.Tests
{
    /// <summary>
    /// Tests in the "Settings" collection do not run in parallel with one another.
    /// </summary>
    [Collection("Settings")]
    public class PartEditorTests
    {
        /// <summary>The editor's changes to the header, a characteristic and a file property are in the file afterwards.</summary>
        [Fact]
        public void EditIsWrittenAndReadsBack()
        {
            using (Catalogue c = new Catalogue())
            {
                string file = c.PartFile("pin.par", "Finish", "zinc");
                Catalogue.Info(@"Fasteners\Pins", "Length", "10").Write(file);
                string length = null;
                EDIT_RESULT rv = EDIT_RESULT.NO_CHANGE;
                using (PartEditorApp app = new PartEditorApp())
                {
                    Dialogs.On<EditorForm>(f =>
                    {
                        EditReport er = f.Report;
                        er.data.FileProps.Single(r => r.strName == "Finish").strValue = "black";
                        PropItem pi = (PropItem)er.colCharItems[1];
                        // The value as the editor shows it after setDisplayValue is kept and
                        // compared after reading back, so the test does not depend on how "12" is
                        // formatted.
                        pi.setDisplayValue("12");
                        length = pi.strDisplayValue();
                        Dialogs.Find<System.Windows.Forms.TextBox>(f, "txtPartName").Text = "Pin 12";
                        f.AcceptButton.PerformClick();
                    }, () => rv = app.Edit(file));
                }
                Assert.Equal(EDIT_RESULT.NEW_CAT, rv);
                SMAPInfo back = new SMAPInfo();
                back.Read(file);
                Assert.Equal("Pin 12", back.ss.LD(Settings.DefaultLanguage).strPartName);
                Assert.Equal(length, back.pm.GetItem(0, 0, Settings.DefaultLanguage).strDisplayValue());
                PropMan pm = new PropMan();
                pm.ReadFile(file);
                Assert.Equal("black", pm.GetCustom("Finish"));
            }
        }

        /// <summary>A file that is not there is refused, with a message naming it.</summary>
        [Fact]
        public void MissingFileFails()
        {
            using (PartEditorApp app = new PartEditorApp())
            {
                EDIT_RESULT rv = EDIT_RESULT.NO_CHANGE;
                // The user's action is empty because no EditorForm is expected; the message box
                // for the missing file is answered and its text is returned in said.
                var said = Dialogs.On<EditorForm>(f => { }, () => rv = app.Edit("/tmp/gone.par"));
                Assert.Equal(EDIT_RESULT.FAILED, rv);
                Assert.Contains(said, t => t.Contains("gone.par"));
            }
        }
    }
}
