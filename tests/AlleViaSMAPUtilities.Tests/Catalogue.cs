using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Utilities.Importing;
using Xunit;

namespace AlleVia.SMAP.Utilities.Tests
{
    /// <summary>
    /// A catalogue database on the MariaDB server of this machine (user smap), made for one test
    /// through the MySQL path and dropped after it, and a standard folder of part files.
    /// </summary>
    internal sealed class Catalogue : IDisposable
    {
        public const string Server = "127.0.0.1";
        public readonly string Name;
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "util009-" + Guid.NewGuid().ToString("N"));

        public Catalogue()
        {
            Directory.CreateDirectory(Folder);
            BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
            Settings.DBType = DBType.MySQL;
            Settings.DBServer = Server;
            Settings.DBServerUser = "smap";
            Settings.DBServerPwd = "smap";
            Settings.GUIDAuthorityMode = GUID_AUTHORITY.TEST_AUTHORITY;
            Settings.StandardFolder = Folder;
            string name = "t" + Guid.NewGuid().ToString("N").Substring(0, 12);
            string errs = "";
            Assert.True(new MySQLDBCreator().CreateDB(Server, name, ref errs), errs);
            Administrative.OnNewDBFill(Cache.StdProperties, Settings.SupportedLanguages, Settings.DefaultLanguage, "");
            Name = Settings.DBName = "xsmp95_" + name;
            DBCache.UseDB = false;
            DBCache.UseDB = true;
        }

        /// <summary>
        /// A standard part: a part file of the CAD stand-in with the given custom properties,
        /// carrying the parts data (with its GUID) of one part of the category, with a length of
        /// the given value (none for null).
        /// </summary>
        public string StdPart(string relPath, string catPath, string partName, string length, params string[] custom)
        {
            string path = Path.Combine(Folder, relPath);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, "");
            PropMan pm = new PropMan();
            for (int i = 0; i < custom.Length; i += 2)
                pm.NewCustom(custom[i], custom[i + 1]);
            Assert.True(AlleVia.SMAP.Base.Cad.CadServer.CADMan.WriteAllProps(path, pm, true));
            Language l = Settings.DefaultLanguage;
            SMAPInfo si = new SMAPInfo(STREAM_TYPE.SINGLE_STREAM);
            si.stream.SH.PartVersion = new SmapVersion(1, 0);
            si.stream.LH(l).strCatPath = catPath;
            if (length != null)
            {
                PropItem p = si.pm.NewItem(0, l);
                p.strName = "Length";
                p.nUnitClass = UNIT_CLASS.uccDistance;
                p.setDisplayValue(length);
                si.pm.SetItem(p);
            }
            si.ss.LD(l).strPartName = partName;
            si.ss.SD.guidPart = Guid.NewGuid().ToString("N");
            si.ss.SD.nPriority = 1;
            si.Write(path);
            return path;
        }

        /// <summary>A part family: one part file carrying the parts data of parts with the given names and GUIDs (name, guid, ...).</summary>
        public string Family(string relPath, string catPath, params string[] nameGuid)
        {
            string path = Path.Combine(Folder, relPath);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, "");
            Assert.True(AlleVia.SMAP.Base.Cad.CadServer.CADMan.WriteAllProps(path, new PropMan(), true));
            Language l = Settings.DefaultLanguage;
            SMAPInfo si = new SMAPInfo(STREAM_TYPE.MULTI);
            si.stream.SH.PartVersion = new SmapVersion(1, 0);
            si.stream.LH(l).strCatPath = catPath;
            PropItem p = si.pm.NewItem(0, l);
            p.strName = "Length";
            p.nUnitClass = UNIT_CLASS.uccDistance;
            si.pm.SetItem(p);
            for (int i = 0; i < nameGuid.Length / 2; i++)
            {
                si.ms.LD(l, i).strPartName = si.ms.LD(l, i).strPartFileName = nameGuid[2 * i];
                si.ms.SD(i).guidPart = nameGuid[2 * i + 1];
                si.ms.SD(i).nPriority = 1;
            }
            si.Write(path);
            return path;
        }

        /// <summary>Registers the standard parts of the folder as a program does; returns the errors reported.</summary>
        public static List<string> ImportStd(string folder)
        {
            Import import = new Import(false);
            List<string> errors = new List<string>();
            import.ErrorOccurred += (file, message) => errors.Add(file + ": " + message);
            import.Import_STD(new CountableWrapStringDict(import.LoadFiles(folder, true, "PAR", ImportMode.STD)), true, false, "test", false);
            return errors;
        }

        /// <summary>
        /// A catalogue's properties carry GUIDs, by which the editors keep them apart; the test
        /// database adds its file properties without.
        /// </summary>
        public void GiveThePropertiesGuids()
        {
            DataTable dt = null;
            Assert.True(BaseDB.RunSQLQuery("update properties set aguid = md5(concat('prop', id_prop)) where aguid = '" + Guids.EMPTY_GUID + "'", ref dt));
            DBCache.UseDB = false;
            DBCache.UseDB = true;
        }

        public int Count(string sql)
        {
            DataTable dt = null;
            Assert.True(BaseDB.RunSQLQuery(sql, ref dt));
            return Convert.ToInt32(dt.Rows[0][0]);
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
