using System;
using System.IO;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Document;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	/// <summary>
	/// A catalogue database on this machine's MariaDB (user smap), made through the MySQL path for
	/// one test and dropped after it, filled with standard parts: each part file carries its parts
	/// data (category, part name) and custom properties.
	/// </summary>
	internal sealed class Catalogue : IDisposable
	{
		public const string Server = "127.0.0.1";
		public readonly string Name;
		public readonly string Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

		public Catalogue()
		{
			Directory.CreateDirectory(Folder);
			Settings.StandardFolder = Folder;
			BaseSettings.CADType = (int)CAD_TYPE.UCCT_SOLIDEDGE;
			Settings.DBType = DBType.MySQL;
			Settings.DBServer = Settings.GUIDServer = Server;
			Settings.DBServerUser = "smap";
			Settings.DBServerPwd = "smap";
			Settings.GUIDAuthorityMode = GUID_AUTHORITY.TEST_AUTHORITY;
			string name = "t" + Guid.NewGuid().ToString("N").Substring(0, 10);
			string errs = "";
			Assert.True(new MySQLDBCreator().CreateDB(Server, name, ref errs), errs);
			Administrative.OnNewDBFill(Cache.StdProperties, Settings.SupportedLanguages, Settings.DefaultLanguage, "");
			Name = Settings.DBName = "xsmp95_" + name;
			DBCache.UseDB = false;
			DBCache.UseDB = true;
		}

		/// <summary>Adds a standard part of the category; custom holds name/value pairs. Returns the category.</summary>
		public Category Part(string catPath, string partName, params string[] custom)
		{
			string path = Path.Combine(Folder, partName + ".par");
			File.WriteAllText(path, "");
			var pm = new PropMan();
			for (int i = 0; i < custom.Length; i += 2)
				pm.NewCustom(custom[i], custom[i + 1]);
			Assert.True(AlleVia.SMAP.Base.Cad.CadServer.CADMan.WriteAllProps(path, pm, true));
			Language l = Settings.DefaultLanguage;
			var si = new SMAPInfo(STREAM_TYPE.SINGLE_STREAM);
			si.stream.SH.PartVersion = new SmapVersion(1, 0);
			si.stream.LH(l).strCatPath = catPath;
			si.ss.LD(l).strPartName = partName;
			si.ss.SD.nPriority = 1;
			si.Write(path);
			var cat = new Category();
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
			foreach (string f in Directory.GetFiles(Folder))
				File.SetAttributes(f, FileAttributes.Normal);
			Directory.Delete(Folder, true);
		}
	}
}
