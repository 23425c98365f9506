using System;
using System.IO;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using Xunit;

namespace AlleVia.SMAP.Document.Tests
{
    /// <summary>
    /// A catalogue database on the MariaDB server of this machine (user smap), made for one test
    /// through the MySQL path and dropped after it, and part files in a temporary folder.
    /// </summary>
    internal sealed class Catalogue : IDisposable
    {
        public readonly string Name;
        public readonly string Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

        public Catalogue()
        {
            Directory.CreateDirectory(Folder);
            BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
            Settings.DBType = DBType.MySQL;
            Settings.DBServer = GuidTests.Server;
            Settings.DBServerUser = "smap";
            Settings.DBServerPwd = "smap";
            Settings.GUIDAuthorityMode = GUID_AUTHORITY.TEST_AUTHORITY;
            string name = "t" + Guid.NewGuid().ToString("N").Substring(0, 12);
            string errs = "";
            Assert.True(new MySQLDBCreator().CreateDB(GuidTests.Server, name, ref errs), errs);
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

        public void Dispose()
        {
            DBCache.UseDB = false;
            string errs = "";
            new MySQLDBCreator().DropDB(GuidTests.Server, Name, ref errs);
            foreach (string f in Directory.GetFiles(Folder))
                File.SetAttributes(f, FileAttributes.Normal);
            Directory.Delete(Folder, true);
        }
    }
}
