/*
 * Drives the bulk part adder wizard step by step and checks what it writes into part files, for
 * manual input, a part without a value, family members, file listing, extending with generation, a
 * German-only language setup, extend patterns, spreadsheet input and Content Center data. Step
 * returns the control shown in the wizard's main panel and Next clicks the Next button, so each
 * test casts the current step to the type it expects at that point. Dialogs.On takes the code that
 * works the form and the code that opens it, AddParts or ShowDialog. The last tests call the
 * base-36 suffix, the fastener value check and the category rename directly, without the wizard.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.BulkPartAdder;
using AlleVia.SMAP.BulkPartAdder.Inventor;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.EditControls;
using Xunit;

namespace AlleVia.SMAP.Tests
{
    [Collection("Settings")]
    public class BulkPartAdderTests
    {
        /// <summary>
        /// Each wizard step is the first child of pnlMain, so the casts in the tests depend on the
        /// step order.
        /// </summary>
        private static Control Step(Form f) => Dialogs.Find<Panel>(f, "pnlMain").Controls[0];

        private static void Next(Form f) => Dialogs.Find<ButtonC>(f, "btnNext").PerformClick();

        /// <summary>Two parts entered by hand get the category chosen, with its characteristic, and their values written into their files.</summary>
        [Fact]
        public void ManualInputWritesBothParts()
        {
            using (Catalogue c = new Catalogue())
            {
                c.Pins();
                string[] files = { c.PartFile("pin a.par"), c.PartFile("pin b.par") };
                var app = new BulkPartApp(null);
                BulkPartApp.BulkAddResult result = BulkPartApp.BulkAddResult.Cancel;
                Dialogs.On<AdderForm>(f =>
                {
                    // Manual input is chosen before the first Next, so the following step is
                    // ManualOptions, which receives the two files.
                    Dialogs.Find<RadioButtonC>(f, "rdbManual").Checked = true;
                    Next(f);
                    var manual = (ManualOptions)Step(f);
                    manual.Report.DataSource.LoadVars(files);
                    manual.RebindReport();
                    Next(f);
                    SingleLangEditReport er = ((CatPropEditor)Step(f)).Report;
                    // Selecting Fasteners\Pins gives the parts the category whose Length column is
                    // filled after the next Next.
                    Dialogs.Find<CatTreeEditor>(f, "ctrCatEdit").SelectNode(@"Fasteners\Pins");
                    Next(f);
                    // Parts 0 and 1 get 10 and 12, which the checks after the wizard expect in pin
                    // a and pin b.
                    er.PartVal.FindBy_idPart(0)["Length"] = "10";
                    er.PartVal.FindBy_idPart(1)["Length"] = "12";
                    Next(f);
                    Dialogs.Find<ButtonC>(f, "btnFinish").PerformClick();
                }, () => result = app.AddParts());
                Assert.Equal(BulkPartApp.BulkAddResult.Finish, result);
                for (int i = 0; i < 2; i++)
                {
                    SMAPInfo back = new SMAPInfo();
                    back.Read(files[i]);
                    Assert.Equal(@"Fasteners\Pins", back.ss.LH(Settings.DefaultLanguage).strCatPath);
                    // Characteristic 0 of member 0 holds the value: file index 0 expects 10, index
                    // 1 expects 12.
                    Assert.Equal(i == 0 ? 10.0 : 12.0, back.pm.GetItem(0, 0, Settings.DefaultLanguage).numVal(0));
                }
            }
        }

        /// <summary>Parts written one by one: a part without its value fails, and the part after it is still written.</summary>
        [Fact]
        public void PartWithoutValueLeavesTheNextPartWritten()
        {
            using (Catalogue c = new Catalogue())
            {
                c.Pins();
                string[] files = { c.PartFile("pin a.par"), c.PartFile("pin b.par") };
                var app = new BulkPartApp(null);
                bool written = true;
                int stops = 0;
                Dialogs.On<AdderForm>(f =>
                {
                    Dialogs.Find<RadioButtonC>(f, "rdbManual").Checked = true;
                    Next(f);
                    var manual = (ManualOptions)Step(f);
                    manual.Report.DataSource.LoadVars(files);
                    manual.RebindReport();
                    Next(f);
                    SingleLangEditReport er = ((CatPropEditor)Step(f)).Report;
                    Dialogs.Find<CatTreeEditor>(f, "ctrCatEdit").SelectNode(@"Fasteners\Pins");
                    Next(f);
                    // Only part 1 gets a Length value; part 0 is left without one.
                    er.PartVal.FindBy_idPart(1)["Length"] = "12";
                    Next(f);
                    // VarStop is counted per part that stops the write; exactly one stop is
                    // expected, for part 0.
                    er.DataSource.VarStop += () => stops++;
                    // WriteSingle is called directly with empty lists and English; its false
                    // result reports that not every part was written, while part 1 must still
                    // carry 12.
                    written = er.DataSource.WriteSingle(new System.Collections.SortedList(), new System.Collections.SortedList(), new EmptyLogMan(false), false, AlleVia.Common.Language.English);
                }, () => app.AddParts());
                Assert.False(written);
                Assert.Equal(1, stops);
                SMAPInfo back = new SMAPInfo();
                back.Read(files[1]);
                Assert.Equal(12.0, back.pm.GetItem(0, 0, Settings.DefaultLanguage).numVal(0));
            }
        }

        /// <summary>A family master chosen through "..." gives each member its part, written with the member's own value.</summary>
        [Fact]
        public void FamilyMembersBecomePartsWithTheirValues()
        {
            using (Catalogue c = new Catalogue())
            {
                c.Pins();
                string master = c.PartFile("pin.par");
                // The master is opened, given a variable L and two family members m0 and m1 with L
                // of 10 and 12, then saved and closed before the wizard reads it.
                var doc = (SolidEdge.StandIn.Document)new SolidEdge.StandIn.SolidEdgeApplication().Documents.Open(master);
                ((SolidEdge.StandIn.VariablesObject)doc.Variables).Add("L", "0");
                for (int i = 0; i < 2; i++)
                {
                    var length = new SolidEdge.StandIn.VariableData { Name = "L", Value = 10 + 2 * i };
                    doc.Data.FamilyMembers.Add(new SolidEdge.StandIn.FamilyMemberData { Name = "m" + i, Variables = { length } });
                    // The member files pin_m0.par and pin_m1.par exist beforehand in the catalogue
                    // folder, and the checks read the values from them afterwards.
                    c.PartFile("pin_m" + i + ".par");
                }
                doc.Save();
                doc.Close();
                Dialogs.On<AdderForm>(f =>
                {
                    Dialogs.Find<RadioButtonC>(f, "rdbFamily").Checked = true;
                    Next(f);
                    // Dialogs.File answers the file dialog that btnMaster opens with pin.par in
                    // the catalogue folder.
                    Dialogs.File(() => Dialogs.Find<ButtonC>(f, "btnMaster").PerformClick(), c.Folder, "pin.par");
                    Next(f);
                    Next(f);
                    Dialogs.Find<CatTreeEditor>(f, "ctrCatEdit").SelectNode(@"Fasteners\Pins");
                    Next(f);
                    // The mapping row takes the family's variable L for the characteristic.
                    var grid = Dialogs.Find<EditPartGrid>(f, "fxgPartVal");
                    int col = grid.Cols["Length"].Index;
                    // StartEditing, setting the editor text and FinishEditing enter L as a user
                    // would, so the grid's own commit of the edit runs.
                    grid.StartEditing(1, col);
                    grid.Editor.Text = "L";
                    grid.FinishEditing();
                    Next(f);
                    Dialogs.Find<ButtonC>(f, "btnFinish").PerformClick();
                }, () => new BulkPartApp(null).AddParts());
                for (int i = 0; i < 2; i++)
                {
                    SMAPInfo back = new SMAPInfo();
                    back.Read(Path.Combine(c.Folder, "pin_m" + i + ".par"));
                    // m0 must carry 10 and m1 12, the values of L in each family member.
                    Assert.Equal(10.0 + 2 * i, back.pm.GetItem(0, 0, Settings.DefaultLanguage).numVal(0));
                }
            }
        }

        /// <summary>"Add Files..." lists a folder's part files, and its other files not.</summary>
        [Fact]
        public void AddFilesListsThePartFiles()
        {
            using (Catalogue c = new Catalogue())
            {
                c.PartFile("pin a.par");
                // A text file beside the part file must be left out of the listing.
                File.WriteAllText(Path.Combine(c.Folder, "notes.txt"), "");
                List<string> listed = null;
                Dialogs.On<AdderForm>(f =>
                {
                    Dialogs.Find<RadioButtonC>(f, "rdbManual").Checked = true;
                    Next(f);
                    // The names Dialogs.File returns for the folder are what the listing is
                    // checked against.
                    listed = Dialogs.File(() => Dialogs.Find<ButtonC>(f, "btnMultiSelect").PerformClick(), c.Folder);
                }, () => new BulkPartApp(null).AddParts());
                Assert.Contains("pin a.par", listed);
                Assert.DoesNotContain("notes.txt", listed);
            }
        }

        /// <summary>Extending parts not generated yet: "Yes" has them generated first, by the document's own generation.</summary>
        [Fact]
        public void ExtendingGeneratesThePartsFirst()
        {
            using (Catalogue c = new Catalogue())
            {
                Category pins = c.TwoPins();
                var parts = pins.DocbyID.Values.Cast<StdDocument>().ToList();
                // generate stands in for the adder's generation: it calls Generate on each
                // document of the category it receives and reports success.
                BulkPartApp.GenerateDelegate generate = docs =>
                {
                    foreach (StdDocument doc in docs.DocbyID.Values)
                        doc.Generate(new EmptyLogMan(false), false);
                    return true;
                };
                List<string> said = Dialogs.On<AdderForm>(f =>
                {
                    Dialogs.Find<RadioButtonC>(f, "rdbExisting").Checked = true;
                    Next(f);
                    Dialogs.Find<AlleVia.SMAP.Controls.CatViewer>(f, "ctrCatTree").SelectedID = pins.ID;
                    var list = Dialogs.Find<AlleVia.SMAP.Controls.DocumentListView>(f, "ctrPartList");
                    // The selection spans every row from the first below the fixed rows to the
                    // last, so both parts of the category are chosen.
                    list.Select(list.Rows.Fixed, 0, list.Rows.Count - 1, 0);
                    Next(f);
                }, () => new BulkPartApp(generate).AddParts());
                // said collects the texts the dialogs showed; one must mention generate, and both
                // part files must exist afterwards.
                Assert.Contains(said, t => t.Contains("generate"));
                Assert.All(parts, p => Assert.True(File.Exists(p.FilePath), p.FilePath));
            }
        }

        /// <summary>Extending, with German the only language and so the report's, writes each part under the file name the extend steps gave it.</summary>
        [Fact]
        public void ExtendWritesTheFileNameOfTheReportLanguage()
        {
            // The UI language, default language and supported languages are saved here and put
            // back in finally, since Settings are global and shared with the other tests of the
            // collection.
            AlleVia.Common.Language ui = LocalLRS.Lang, defaultLanguage = Settings.DefaultLanguage;
            object[] languages = Settings.SupportedLanguages.ToArray();
            Settings.SupportedLanguages.Clear();
            // The chained assignment makes German the UI language, the default language and the
            // only supported language.
            Settings.SupportedLanguages.Add(Settings.DefaultLanguage = LocalLRS.Lang = AlleVia.Common.Language.German);
            try
            {
                using (Catalogue c = new Catalogue())
                {
                    c.Pins();
                    string file = c.PartFile("pin a.par");
                    SingleLangEditReport er = null;
                    Dialogs.On<AdderForm>(f =>
                    {
                        Dialogs.Find<RadioButtonC>(f, "rdbManual").Checked = true;
                        Next(f);
                        var manual = (ManualOptions)Step(f);
                        manual.Report.DataSource.LoadVars(new[] { file });
                        manual.RebindReport();
                        Next(f);
                        er = ((CatPropEditor)Step(f)).Report;
                        Dialogs.Find<CatTreeEditor>(f, "ctrCatEdit").SelectNode(@"Fasteners\Pins");
                        Next(f);
                        er.PartVal.FindBy_idPart(0)["Length"] = "10";
                        // A file name as the extend steps make it.
                        er.PartVal.FindBy_idPart(0).strFileName = "stift a.par";
                        ((I_SingleLangConsumer)Step(f)).UpdateReport(false);
                    }, () => new BulkPartApp(null).AddParts());
                    // The report is then set up for extending existing parts, with the single
                    // source file mapped to an empty StdDocument, and WriteLog processes it
                    // outside the wizard.
                    er.ext = new ExtPropSet();
                    er.Mapping = InputMappingType.ExtendExisting;
                    er.SourceFiles = new System.Collections.SortedList { { file, new StdDocument() } };
                    Assert.True(new WriteLog { Report = er }.Process());
                    // The written file must carry the name stift a.par given in the German report,
                    // not the name it was loaded with.
                    Assert.True(File.Exists(Path.Combine(c.Folder, "stift a.par")));
                }
            }
            finally
            {
                Settings.SupportedLanguages.Clear();
                Settings.SupportedLanguages.AddRange(languages);
                Settings.DefaultLanguage = defaultLanguage;
                LocalLRS.Lang = ui;
            }
        }

        /// <summary>A characteristic whose shortcut key is put into the header of the extend pattern takes the key's place there.</summary>
        [Fact]
        public void ShortcutKeyInTheExtendPatternPlacesItsCharacteristic()
        {
            using (Catalogue c = new Catalogue())
            {
                AlleVia.Common.Language l = Settings.DefaultLanguage;
                var er = new SingleLangEditReport(l) { DataSource = new MultiInfo(), SourceFiles = new System.Collections.SortedList() };
                er.ext = new ExtPropSet();
                // AddChar creates a distance characteristic, and its name in the report language
                // is copied into the extend property row.
                MultiInfoSet.PropDefRow pd = er.DataSource.AddChar(UnitMan.UnitClassToString(UNIT_CLASS.uccDistance), "", "", true);
                string name = er.DataSource.PropNames.FindByidPropidLang(pd.idProp, (int)l).strName;
                er.ext.Props.AddPropsRow(pd.idProp, pd.nPropClass, name, 1, true, "", pd.strUnitClass, "");
                // A definition with shortcut SD and its name in the report language are added to
                // the shared DefCharSet tables, and removed in finally so other tests do not see
                // them.
                var prp = DefCharSet.merk.prp.Rows.Add(90001, "SD", "SD", "", (int)PROP_CLASS.SMAP, (int)UNIT_CLASS.uccDistance, 0);
                var lname = DefCharSet.merk.name.Rows.Add(90001, (int)l, name);
                try
                {
                    string original = "[" + MultiInfo.OriginalPartnameWildcard + "]";
                    // The header holds M%SD% followed by a space and the wildcard; after
                    // UpdateReport it must read M [name] and the wildcard, so %SD% turns into a
                    // space plus the characteristic name in brackets.
                    er.ext.Header.AddHeaderRow(er.DataSource.CatGUID, er.DataSource.PartVersion, "M%SD% " + original, false);
                    new WizExtValueStep { Report = er }.UpdateReport(false);
                    Assert.Equal("M [" + name + "] " + original, er.DataSource.LangDef.FindByidLang((int)l).extCommonPattern);
                }
                finally
                {
                    DefCharSet.merk.name.Rows.Remove(lname);
                    DefCharSet.merk.prp.Rows.Remove(prp);
                }
            }
        }

        /// <summary>The active sheet's rows become the parts and its columns their input values.</summary>
        [Fact]
        public void ExcelInputReadsTheSheet()
        {
            using (Catalogue c = new Catalogue())
            {
                // Row 1 of the sheet holds the column names Name and Length, rows 2 and 3 one part
                // each.
                ExcelMan.Sheet sheet = new ExcelMan(false).AddBook().ActiveSheet;
                sheet[1, 1] = "Name";
                sheet[1, 2] = "Length";
                sheet[2, 1] = "pin a";
                sheet[2, 2] = "10";
                sheet[3, 1] = "pin b";
                sheet[3, 2] = "12";
                MultiInfo mi = null;
                Dialogs.On<AdderForm>(f =>
                {
                    Dialogs.Find<RadioButtonC>(f, "rdbSheet").Checked = true;
                    Next(f);
                    mi = ((ExcelOptions)Step(f)).Report.DataSource;
                }, () => new BulkPartApp(null).AddParts());
                // Two parts come out, the header row not counted; part 1 is the sheet's row 3, pin
                // b with 12.
                Assert.Equal(2, mi.VarCount);
                Assert.Equal("pin b", mi.InputMap.FindByidVar(1)["Name"]);
                Assert.Equal("12", mi.InputMap.FindByidVar(1)["Length"]);
            }
        }

        /// <summary>The Content Center dialog shows every column of a family's rows.</summary>
        [Fact]
        public void ContentCenterRowsCarryEveryColumn()
        {
            // The family is placed as a CSV file in a new, uniquely named folder under the local
            // Content Center data, deleted again in finally.
            string lib = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Inventor", "ContentCenter", "AA" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(lib);
            File.WriteAllText(Path.Combine(lib, "ISO 2338.csv"), "Name,Diameter,Length\npin 4x20,4,20\n");
            try
            {
                object last = null;
                Dialogs.On<InventorContentCenterForm>(f =>
                {
                    // Twenty rounds of DoEvents let the dialog's pending messages run before the
                    // grid is read.
                    for (int i = 0; i < 20; i++)
                        Application.DoEvents();
                    DataGridView grid = Dialogs.Find<DataGridView>(f, "tableDataGridView");
                    last = grid.Rows[0].Cells[grid.ColumnCount - 1].Value;
                }, () => new InventorContentCenterForm().ShowDialog());
                // The last column of the first row is Length, so 20 shows the row carries every
                // column up to the last.
                Assert.Equal("20", last);
            }
            finally
            {
                Directory.Delete(lib, true);
            }
        }

        [Fact]
        public void VariantSuffixCountsInBase36()
        {
            // Worked: 0 gives 000, padded to three digits; 100 = 2×36 + 28, and digit 28 is S
            // after 0–9 and A–R, giving 02S; -1 gives an empty string.
            Assert.Equal("000", BulkPartApp.GetVarSuffix(0));
            Assert.Equal("02S", BulkPartApp.GetVarSuffix(100));
            Assert.Equal("", BulkPartApp.GetVarSuffix(-1));
        }

        /// <summary>A fastener part without a value for one of its attributes is refused.</summary>
        [Fact]
        public void MissingValueIsRefused()
        {
            var mi = new MultiInfo();
            // Group B is loaded, one empty file name gives a single part 0, and only its diameter
            // is set to 8.
            mi.LoadBC(BCStream.BC_CLASS.CLASS_GROUP_B);
            mi.LoadVars(new[] { "" });
            mi.PropVals.AddPropValsRow(mi.PropDef.FindByidProp((int)PROP_CLASS.BC + (int)BCStream.BC_ATTR.B_DIAMETER), mi.VarDef.FindByidVar(0), "8");
            // ToBC(0) must refuse the part because its length has no value, and the message names
            // LENGTH.
            var e = Assert.Throws<EmptyValueException>(() => mi.ToBC(0));
            Assert.Contains("LENGTH", e.Message);
        }

        /// <summary>A user category renamed in the category tree keeps its own data, under the trimmed name.</summary>
        [Fact]
        public void RenamedCategoryKeepsItsData()
        {
            using (var tree = new CatTreeEditor())
            {
                string guid = Guid.NewGuid().ToString();
                // The node carries text, specification, ID, GUID, norm, catalogue, part version,
                // Tag and VNC; after the rename all of them except the text must be unchanged.
                var node = new CatNode("New category 1", "Spec", 7, guid, NORM_ID.DIN, CATALOG_ID.PIPING, 3) { Tag = "my", VNC = "nav" };
                tree.Nodes.Add(node);
                // OnAfterLabelEdit is protected on TreeView, so it is reached by reflection, with
                // a label that has spaces around it.
                typeof(TreeView).GetMethod("OnAfterLabelEdit", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
                    .Invoke(tree, new object[] { new NodeLabelEditEventArgs(node, " Bolts ") });
                var renamed = (CatNode)tree.Nodes[0];
                // The node is read again from the tree, and its text must be Bolts with the spaces
                // trimmed.
                Assert.Equal(new object[] { "Bolts", "Spec", 7, guid, NORM_ID.DIN, CATALOG_ID.PIPING, 3, "my", "nav" },
                    new object[] { renamed.Text, renamed.Specification, renamed.ID, renamed.catGUID, renamed.Norm, renamed.Catalog, renamed.nPartVersion, renamed.Tag, renamed.VNC });
            }
        }
    }
}
