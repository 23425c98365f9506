using System;
using System.IO;
using System.Linq;
using System.Reflection;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP.PartFinderLib.Tests
{
    /// <summary>
    /// A catalogue database on the MariaDB server of this machine (user smap), made for one test
    /// through the MySQL path and dropped after it, with its folders in a temporary folder.
    /// </summary>
    internal sealed class Catalogue : IDisposable
    {
        public const string Server = "127.0.0.1";
        public readonly string Name;
        public readonly string Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

        public Catalogue()
        {
            foreach (string sub in new[] { "smap", "work", "std/Navigation" })
                Directory.CreateDirectory(Path.Combine(Folder, sub));
            // The standard folder's picture for categories without one of their own.
            using (var template = new System.Drawing.Bitmap(16, 16))
                template.Save(Path.Combine(Folder, "std/Navigation/template.png"));
            Settings.SMAPFolder = Path.Combine(Folder, "smap");
            Settings.WorkingFolder = Path.Combine(Folder, "work");
            Settings.StandardFolder = Path.Combine(Folder, "std");
            Settings.DBType = DBType.MySQL;
            Settings.DBServer = Server;
            Settings.DBServerUser = "smap";
            Settings.DBServerPwd = "smap";
            Settings.GUIDAuthorityMode = GUID_AUTHORITY.TEST_AUTHORITY;
            string name = "t" + Guid.NewGuid().ToString("N").Substring(0, 12);
            string errs = "";
            Assert.True(new MySQLDBCreator().CreateDB(Server, name, ref errs), errs);
            Administrative.OnNewDBFill(Cache.StdProperties, Settings.SupportedLanguages, Settings.DefaultLanguage, "");
            Name = Settings.DBName = "xsmp95_" + name;
            DBCache.UseDB = false;
            DBCache.UseDB = true;
        }

        /// <summary>
        /// A category whose parts (variants of one part file) have the given names and values of one
        /// characteristic, a variable one when it names a CAD variable.
        /// </summary>
        public Category AddCategory(string branch, string charName, string[] names, double[] values, string variable = "")
        {
            Language l = Settings.DefaultLanguage;
            string mother = Path.Combine(Settings.StandardFolder, Guid.NewGuid().ToString("N") + ".par");
            File.WriteAllText(mother, "");
            Assert.True(AlleVia.SMAP.Base.Cad.CadServer.CADMan.WriteAllProps(mother, new PropMan(), true));
            if (variable != "")
            {
                var part = (SolidEdge.StandIn.Document)new SolidEdge.StandIn.SolidEdgeApplication().Documents.Open(mother);
                ((SolidEdge.StandIn.VariablesObject)part.Variables).Add(variable, "0");
                part.Save();
                part.Close();
            }
            SMAPInfo si = new SMAPInfo(STREAM_TYPE.MULTI);
            si.stream.SH.PartVersion = new SmapVersion(1, 0);
            si.stream.SH.dtPartDate = DateTime.Today;
            si.stream.LH(l).strCatPath = branch;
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
            Category cat = new Category();
            bool abort = false;
            Assert.True(cat.ReadSmapInfo(mother, ref abort));
            cat.Synchronize(ref abort);
            return cat;
        }

        /// <summary>Makes the part files of the category from its part file.</summary>
        public static void Generate(Category cat)
        {
            foreach (System.Collections.DictionaryEntry e in cat.DocbyID)
                ((StdDocument)e.Value).Generate(new EmptyLogMan(false), false);
        }

        public void Dispose()
        {
            DBCache.UseDB = false;
            string errs = "";
            new MySQLDBCreator().DropDB(Server, Name, ref errs);
            foreach (string f in Directory.GetFiles(Folder, "*", SearchOption.AllDirectories))
                File.SetAttributes(f, FileAttributes.Normal);
            Directory.Delete(Folder, true);
        }
    }

    /// <summary>The Part Finder window in CAD mode in a given licence mode, shown, with access to its parts.</summary>
    internal sealed class Finder : IDisposable
    {
        public readonly PFForm Form;
        public readonly PFCore Core;

        public Finder(PFmode mode)
        {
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
