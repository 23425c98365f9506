using System;
using System.IO;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP.Tests
{
    /// <summary>
    /// A catalogue database on the MariaDB server of this machine (user smap), made for one test
    /// and dropped after it, and a standard folder with part files of the CAD stand-in.
    /// </summary>
    internal sealed class Catalogue : IDisposable
    {
        public const string Server = "127.0.0.1";
        public readonly string Name;
        public readonly string Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

        public Catalogue()
        {
            Directory.CreateDirectory(Path.Combine(Folder, "Navigation"));
            using (var template = new System.Drawing.Bitmap(16, 16))
                template.Save(Path.Combine(Folder, "Navigation", "template.png"));
            Settings.StandardFolder = Folder;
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

        /// <summary>A part file of the CAD stand-in with the given custom properties.</summary>
        public string PartFile(string name, params string[] custom)
        {
            string path = Path.Combine(Folder, name);
            File.WriteAllText(path, "");
            PropMan pm = new PropMan();
            for (int i = 0; i < custom.Length; i += 2)
                pm.NewCustom(custom[i], custom[i + 1]);
            Assert.True(AlleVia.SMAP.Base.Cad.CadServer.CADMan.WriteAllProps(path, pm, true));
            return path;
        }

        /// <summary>Parts data of one part of a category with one length characteristic.</summary>
        public static SMAPInfo Info(string catPath, string charName, string value)
        {
            Language l = Settings.DefaultLanguage;
            SMAPInfo si = new SMAPInfo(STREAM_TYPE.SINGLE_STREAM);
            si.stream.SH.PartVersion = new SmapVersion(1, 0);
            si.stream.SH.dtPartDate = DateTime.Today;
            si.stream.LH(l).strCatPath = catPath;
            si.stream.LH(l).strCatSpec = "DIN 7";
            si.ss.LD(l).strPartName = charName + " " + value;
            si.ss.SD.nPriority = 1;
            PropItem p = si.pm.NewItem(0, l);
            p.strName = charName;
            p.nUnitClass = UNIT_CLASS.uccDistance;
            p.setDisplayValue(value);
            si.pm.SetItem(p);
            return si;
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
}
