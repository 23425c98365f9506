using System;
using System.IO;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP
{
    /// <summary>
    /// A catalogue database on the MariaDB server of this machine (user smap), made for one test
    /// through the MySQL path and dropped after it, and part files in a temporary folder. Each test
    /// project's Setup makes its own folders and settings. The CAD is Solid Edge (its stand-in), as the installer
    /// registers it.
    /// </summary>
    internal sealed partial class Catalogue : IDisposable
    {
        public const string Server = "127.0.0.1";
        public readonly string Name;
        public string Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        int nameLength = 12;

        public Catalogue()
        {
            BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
            Setup();
            Directory.CreateDirectory(Folder);
            Settings.DBType = DBType.MySQL;
            Settings.DBServer = Server;
            Settings.DBServerUser = "smap";
            Settings.DBServerPwd = "smap";
            Settings.GUIDAuthorityMode = GUID_AUTHORITY.TEST_AUTHORITY;
            string name = "t" + Guid.NewGuid().ToString("N").Substring(0, nameLength);
            string errs = "";
            Assert.True(new MySQLDBCreator().CreateDB(Server, name, ref errs), errs);
            Administrative.OnNewDBFill(Cache.StdProperties, Settings.SupportedLanguages, Settings.DefaultLanguage, "");
            Name = Settings.DBName = "xsmp95_" + name;
            DBCache.UseDB = false;
            DBCache.UseDB = true;
        }

        partial void Setup();

        /// <summary>
        /// Leaves the connection as a program finds it when it starts in a fresh process (no command, none open until
        /// something opens it) and turns the cache on as the program's start does.
        /// </summary>
        public static void Restart()
        {
            DBCache.UseDB = false;
            var hidden = System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Static;
            typeof(BaseDBInfo).GetField("Mycmd", hidden).SetValue(Administrative.DBInfo, null);
            typeof(BaseDBInfo).Assembly.GetType("AlleVia.SMAP.Base.DB.Executive.mysql").GetField("b_isok", hidden).SetValue(null, false);
            DBCache.UseDB = true;
        }

        /// <summary>The standard folder's picture for categories without one of their own.</summary>
        static void Template(string std)
        {
            Directory.CreateDirectory(Path.Combine(std, "Navigation"));
            using (var template = new System.Drawing.Bitmap(16, 16))
                template.Save(Path.Combine(std, "Navigation", "template.png"));
        }

        /// <summary>A part file of the CAD stand-in with the given custom properties.</summary>
        public string PartFile(string name, params string[] custom)
        {
            string path = Path.Combine(Folder, name);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, "");
            PropMan pm = new PropMan();
            for (int i = 0; i < custom.Length; i += 2)
                pm.NewCustom(custom[i], custom[i + 1]);
            Assert.True(AlleVia.SMAP.Base.Cad.CadServer.CADMan.WriteAllProps(path, pm, true));
            return path;
        }

        /// <summary>Parts data of the category, no parts yet.</summary>
        public static SMAPInfo Info(STREAM_TYPE type, string catPath)
        {
            SMAPInfo si = new SMAPInfo(type);
            si.stream.SH.PartVersion = new SmapVersion(1, 0);
            si.stream.LH(Settings.DefaultLanguage).strCatPath = catPath;
            return si;
        }

        /// <summary>Gives the parts data a length characteristic, with the value unless null (and the GUID, if given).</summary>
        static void Characteristic(SMAPInfo si, string name, string value, string guid = null)
        {
            PropItem p = si.pm.NewItem(0, Settings.DefaultLanguage);
            p.strName = name;
            p.guidProp = guid ?? p.guidProp;
            p.nUnitClass = UNIT_CLASS.uccDistance;
            if (value != null)
                p.setDisplayValue(value);
            si.pm.SetItem(p);
        }

        /// <summary>The category of the part file's parts data, synchronized.</summary>
        static Category Synchronized(string path)
        {
            Category cat = new Category();
            bool abort = false;
            Assert.True(cat.ReadSmapInfo(path, ref abort));
            cat.Synchronize(ref abort);
            return cat;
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
