using System.Collections;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    [Collection("Settings")]
    public class MultiEditTests
    {
        /// <summary>
        /// The user enters a value of a custom property for both documents in the editor and
        /// confirms; Update writes it into both part files.
        /// </summary>
        [Fact]
        public void MultiEditWritesAPropertyToTwoDocuments()
        {
            using (Catalogue c = new Catalogue())
            {
                string[] files =
                {
                    c.StdPart(@"Bolts/bolt m6.par", @"Fasteners\Bolts", "Bolt M6", null, "Finish", "plain"),
                    c.StdPart(@"Bolts/bolt m8.par", @"Fasteners\Bolts", "Bolt M8", null, "Finish", "plain")
                };
                Assert.Empty(Catalogue.ImportStd(c.Folder));
                c.GiveThePropertiesGuids();
                string finish = DBCache.Properties.Cast<DictionaryEntry>().Select(e => (PropDef)e.Value).Single(p => p.Name == "Finish").ID.ToString();

                MultiEdit edit = new MultiEdit();
                MultiDocArray changed;
                // An error raised while the editor's grid is built is passed over, as Continue in
                // the error dialog does; Mono without a handler would close the editor instead.
                System.Threading.ThreadExceptionEventHandler passOver = (s, e) => { };
                Application.ThreadException += passOver;
                using (Timer user = new Timer { Interval = 50 })
                {
                    user.Tick += (s, e) =>
                    {
                        DocumentPropertyEditor editor = Application.OpenForms.OfType<DocumentPropertyEditor>().FirstOrDefault(f => f.Visible);
                        if (editor == null)
                            return;
                        foreach (DataRow row in ((DocGroupReport)editor.DataSource).Table.Rows)
                            row[finish] = "zinc";
                        editor.DialogResult = DialogResult.OK;
                    };
                    user.Start();
                    changed = edit.RunEditor(files.Select(f => (DBDocument)new StdDocument(DBDoc.Get_DocID_By_FilePath(f))), false, CheckState.Unchecked);
                }
                Application.ThreadException -= passOver;
                Assert.Equal(2, changed.Count);
                edit.Update(changed);

                foreach (string file in files)
                {
                    PropMan pm = new PropMan();
                    pm.ReadFile(file);
                    Assert.Equal("zinc", pm.GetCustom("Finish"));
                }
            }
        }
    }
}
