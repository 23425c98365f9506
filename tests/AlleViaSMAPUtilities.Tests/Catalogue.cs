using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Utilities.Importing;
using Xunit;

namespace AlleVia.SMAP
{
    /// <summary>With a standard folder of part files.</summary>
    partial class Catalogue
    {
        partial void Setup()
        {
            Folder = Path.Combine(Path.GetTempPath(), "util009-" + Guid.NewGuid().ToString("N"));
            Settings.StandardFolder = Folder;
        }

        /// <summary>
        /// A standard part: a part file of the CAD stand-in with the given custom properties,
        /// carrying the parts data (with its GUID) of one part of the category, with a length (one
        /// GUID for all) of the given value (none for null).
        /// </summary>
        public string StdPart(string relPath, string catPath, string partName, string length, params string[] custom)
        {
            string path = PartFile(relPath, custom);
            SMAPInfo si = Info(STREAM_TYPE.SINGLE_STREAM, catPath);
            if (length != null)
                Characteristic(si, "Length", length, "6c656e677468000000000000000000aa");
            si.ss.LD(Settings.DefaultLanguage).strPartName = partName;
            si.ss.SD.guidPart = Guid.NewGuid().ToString("N");
            si.ss.SD.nPriority = 1;
            si.Write(path);
            return path;
        }

        /// <summary>A part family: one part file carrying the parts data of parts with the given names and GUIDs (name, guid, ...).</summary>
        public string Family(string relPath, string catPath, params string[] nameGuid)
        {
            string path = PartFile(relPath);
            Language l = Settings.DefaultLanguage;
            SMAPInfo si = Info(STREAM_TYPE.MULTI, catPath);
            Characteristic(si, "Length", null);
            for (int i = 0; i < nameGuid.Length / 2; i++)
            {
                si.ms.LD(l, i).strPartName = si.ms.LD(l, i).strPartFileName = nameGuid[2 * i];
                si.ms.SD(i).guidPart = nameGuid[2 * i + 1];
                si.ms.SD(i).nPriority = 1;
            }
            si.Write(path);
            return path;
        }

        /// <summary>Registers the standard parts of the folder as a program does, with their links if asked; returns the errors reported.</summary>
        public static List<string> ImportStd(string folder, bool links = false)
        {
            Import import = new Import(false);
            List<string> errors = new List<string>();
            import.ErrorOccurred += (file, message) => errors.Add(file + ": " + message);
            import.Import_STD(new CountableWrapStringDict(import.LoadFiles(folder, true, "PAR", ImportMode.STD)), true, links, "test", false);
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
    }
}
