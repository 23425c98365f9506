using System.Linq;
using System.Windows.Forms;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.BulkPartAdder;
using AlleVia.SMAP.EditControls;
using Xunit;

namespace AlleVia.SMAP.Tests
{
    [Collection("Settings")]
    public class BulkPartAdderTests
    {
        private static Control Step(Form f) => Dialogs.Find<Panel>(f, "pnlMain").Controls[0];

        private static void Next(Form f) => Dialogs.Find<ButtonC>(f, "btnNext").PerformClick();

        /// <summary>Two parts entered by hand get the category, a characteristic and its values written into their files.</summary>
        [Fact]
        public void ManualInputWritesBothParts()
        {
            using (Catalogue c = new Catalogue())
            {
                string[] files = { c.PartFile("pin a.par"), c.PartFile("pin b.par") };
                var app = new BulkPartApp(null);
                BulkPartApp.BulkAddResult result = BulkPartApp.BulkAddResult.Cancel;
                Dialogs.On<AdderForm>(f =>
                {
                    Dialogs.Find<RadioButtonC>(f, "rdbManual").Checked = true;
                    Next(f);
                    var manual = (ManualOptions)Step(f);
                    manual.Report.DataSource.LoadVars(files);
                    manual.RebindReport();
                    Next(f);
                    var cat = (CatPropEditor)Step(f);
                    SingleLangEditReport er = cat.Report;
                    Dialogs.Find<CatTreeEditor>(f, "ctrCatEdit").SelectNode(@"Fasteners\Pins", true);
                    Dialogs.Find<TextBoxC>(f, "txtSpecification").Text = "DIN 7";
                    er.DataSource.AddChar(UnitMan.UnitClassToString(UNIT_CLASS.uccDistance), UnitMan.UnitToString(UNIT_CLASS.uccDistance, UNIT.MM), "", true);
                    Next(f);
                    string col = er.Props.Cast<SingleLangEditSet.PropsRow>().Single(p => p._nPropClass == (int)PROP_CLASS.SMAP).strName;
                    er.PartVal.FindBy_idPart(0)[col] = "10";
                    er.PartVal.FindBy_idPart(1)[col] = "12";
                    for (int i = 0; i < 3 && !Dialogs.Find<ButtonC>(f, "btnFinish").Enabled; i++)
                        Next(f);
                    Dialogs.Find<ButtonC>(f, "btnFinish").PerformClick();
                }, () => result = app.AddParts());
                Assert.Equal(BulkPartApp.BulkAddResult.Finish, result);
                for (int i = 0; i < 2; i++)
                {
                    SMAPInfo back = new SMAPInfo();
                    back.Read(files[i]);
                    Assert.Equal(@"Fasteners\Pins", back.ss.LH(Settings.DefaultLanguage).strCatPath);
                    Assert.Equal(i == 0 ? 10.0 : 12.0, back.pm.GetItem(0, 0, Settings.DefaultLanguage).numVal(0));
                }
            }
        }

        /// <summary>The active sheet's rows become the parts and its columns their input values.</summary>
        [Fact]
        public void ExcelInputReadsTheSheet()
        {
            using (Catalogue c = new Catalogue())
            {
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
                Assert.Equal(2, mi.VarCount);
                Assert.Equal("pin b", mi.InputMap.FindByidVar(1)["Name"]);
                Assert.Equal("12", mi.InputMap.FindByidVar(1)["Length"]);
            }
        }

        /// <summary>A fastener part without a value for one of its attributes is refused.</summary>
        [Fact]
        public void MissingValueIsRefused()
        {
            var mi = new MultiInfo();
            mi.LoadBC(BCStream.BC_CLASS.CLASS_GROUP_B);
            mi.LoadVars(new[] { "" });
            mi.PropVals.AddPropValsRow(mi.PropDef.FindByidProp((int)PROP_CLASS.BC + (int)BCStream.BC_ATTR.B_DIAMETER), mi.VarDef.FindByidVar(0), "8");
            var e = Assert.Throws<EmptyValueException>(() => mi.ToBC(0));
            Assert.Contains("LENGTH", e.Message);
        }
    }
}
