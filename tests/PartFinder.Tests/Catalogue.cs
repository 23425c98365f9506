using System;
using System.IO;
using System.Linq;
using System.Reflection;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP
{
    /// <summary>With its folders in the temporary folder.</summary>
    partial class Catalogue
    {
        partial void Setup()
        {
            Directory.CreateDirectory(Settings.SMAPFolder = Path.Combine(Folder, "smap"));
            Directory.CreateDirectory(Settings.WorkingFolder = Path.Combine(Folder, "work"));
            Template(Settings.StandardFolder = Path.Combine(Folder, "std"));
        }

        /// <summary>
        /// A category whose parts (variants of one part file) have the given names and values of one
        /// characteristic, a variable one when it names a CAD variable.
        /// </summary>
        public Category AddCategory(string branch, string charName, string[] names, double[] values, string variable = "")
        {
            Language l = Settings.DefaultLanguage;
            string mother = PartFile(Path.Combine(Settings.StandardFolder, Guid.NewGuid().ToString("N") + ".par"));
            if (variable != "")
            {
                var part = (SolidEdge.StandIn.Document)new SolidEdge.StandIn.SolidEdgeApplication().Documents.Open(mother);
                ((SolidEdge.StandIn.VariablesObject)part.Variables).Add(variable, "0");
                part.Save();
                part.Close();
            }
            SMAPInfo si = Info(STREAM_TYPE.MULTI, branch);
            si.stream.SH.dtPartDate = DateTime.Today;
            PropItem p = si.pm.NewItem(0, l);
            p.strName = charName;
            p.nUnitClass = UNIT_CLASS.uccDistance;
            p.guidProp = Guid.NewGuid().ToString("N");
            p.strVariable = variable;
            p.nPropClass = variable == "" ? PROP_CLASS.SMAP : PROP_CLASS.SMAPVAR;
            si.pm.SetItem(p);
            for (int i = 0; i < names.Length; i++)
            {
                si.ms.LD(l, i).strPartName = si.ms.LD(l, i).strPartFileName = names[i];
                si.ms.SD(i).nPriority = 1;
                si.ms.SD(i).guidPart = Guid.NewGuid().ToString("N");
                PropItem v = si.pm.GetItem(0, i, l);
                v.setVal(values[i]);
                si.pm.SetItem(v);
            }
            si.Write(mother);
            return Synchronized(mother);
        }

        /// <summary>Makes the part files of the category from its part file.</summary>
        public static void Generate(Category cat)
        {
            foreach (System.Collections.DictionaryEntry e in cat.DocbyID)
                ((StdDocument)e.Value).Generate(new EmptyLogMan(false), false);
        }
    }
}

namespace AlleVia.SMAP.PartFinderLib.Tests
{
    /// <summary>The Part Finder window in CAD mode in a given licence mode, shown, with access to its parts.</summary>
    internal sealed class Finder : IDisposable
    {
        public readonly PFForm Form;
        public readonly PFCore Core;

        public Finder(PFmode mode)
        {
            // No query kept from an earlier close of the Part Finder.
            File.Delete(Path.Combine(Path.GetTempPath(), "StdQuery.qry"));
            Catalogue.Restart();
            typeof(PFCore).GetField("mLicMode", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, mode);
            Form = new PFForm();
            Form.ActionControl = new ActionCAD();
            Form.Show();
            System.Windows.Forms.Application.DoEvents();
            Core = Get<PFCore>(Form, "pfc");
        }

        /// <summary>A field of the Part Finder's own classes by name.</summary>
        public static T Get<T>(object o, string field)
        {
            for (Type t = o.GetType(); t != null; t = t.BaseType)
            {
                FieldInfo f = t.GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
                if (f != null) return (T)f.GetValue(o);
            }
            throw new MissingFieldException(o.GetType().Name, field);
        }

        public T Get<T>(string field) => Get<T>(Core, field);

        /// <summary>
        /// Queries the category as a user does: ticks it, submits it, uses the clause on the property (if one is given)
        /// and searches. Returns the list of the results.
        /// </summary>
        public AlleVia.SMAP.Controls.DocumentListView Query(Category cat, string prop = null, string comparator = null, string value = null)
        {
            Get<AlleVia.SMAP.Controls.SwitchContainer>("swcStdCatQuery").SelectedControl = Get<AlleVia.SMAP.Controls.SwitchContainer>("swcStdQueryCatBuilder");
            Get<AlleVia.SMAP.Controls.Visibility.CatViewer>("cvStdQueryCat").SelectNode(cat.Branch).Checked = true;
            Get<AlleVia.SMAP.Base.Controls.ToolTip.Button>("btnStdQeuryCatSubmit").PerformClick();
            QueryBuilder qb = Get<QueryBuilder>("qbStdQueryBuilder");
            if (prop != null)
            {
                var clause = Get<QueryReport_NEW>(qb, "qrReport").DataSet.Clause.Cast<ReportQuerySet.ClauseRow>().Single(r => r.PropRow.Name == prop);
                clause.Use = true;
                clause.Comparator = comparator;
                clause.StrVal = value;
            }
            Get<AlleVia.Common.UserInterfaces.Controls.ButtonC>(qb, "btnSearch").PerformClick();
            return Get<AlleVia.SMAP.Controls.DocumentListView>("dlvStdRes");
        }

        /// <summary>Answers the next modal window the way a user would.</summary>
        public static void Answer(Action<System.Windows.Forms.Form> user) => Answer(f => { user(f); return true; });

        /// <summary>Answers the modal windows as they come until the user is done (returns true).</summary>
        public static void Answer(Func<System.Windows.Forms.Form, bool> user)
        {
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                var f = System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>().LastOrDefault(x => x.Modal);
                if (f == null) return;
                timer.Stop();
                if (user(f)) timer.Dispose();
                else timer.Start();
            };
            timer.Start();
        }

        public void Dispose()
        {
            Form.ExitAppOnClose = true;
            Form.Close();
            Form.Dispose();
        }
    }
}
