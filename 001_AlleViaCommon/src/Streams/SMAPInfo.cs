using System;
using System.Collections.Generic;
using System.Linq;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.Common.Streams
{
	/// <summary>
	/// The parts data a standard or user part carries inside its CAD file: header (category, norm,
	/// catalogue, version), category and part names per language, characteristics (pm) and the
	/// generation data (gs). A single stream describes one part, a multi stream the parts of a family.
	/// </summary>
	public class SMAPInfo : IDisposable
	{
		internal const string INFO_STREAM = "SMAPInfo";
		internal const string PROPS_STREAM = "SMAPProps";

		public InfoDataSet ids = new InfoDataSet();
		public InfoPropMan pm = new InfoPropMan();
		public GenStream gs;
		public string strStreamFilePath;

		public SMAPInfo()
		{
		}

		public SMAPInfo(STREAM_TYPE nType)
		{
			nStreamType = nType;
		}

		public STREAM_TYPE nStreamType
		{
			get => (STREAM_TYPE)(int)ids.Header.Row["nStreamType"];
			set => ids.Header.Row["nStreamType"] = (int)value;
		}

		/// <summary>The single part, or null when the stream is not a single stream.</summary>
		public SingleStream ss => nStreamType == STREAM_TYPE.SINGLE_STREAM ? new SingleStream(this, 0) : null;

		/// <summary>The parts of a family, or null when the stream is not a multi stream.</summary>
		public MultiStream ms => nStreamType == STREAM_TYPE.MULTI ? new MultiStream(this) : null;

		public InfoStream stream => (InfoStream)ss ?? ms;

		public Language[] Langs => ids.LangInfo.Rows.Cast<InfoDataSet.LangInfoRow>().Select(r => (Language)r.iLangID).ToArray();

		public Language AnyLang => Langs.FirstOrDefault();

		public bool HasLang(Language lang) => ids.LangInfo.FindByiLangID((int)lang) != null;

		/// <summary>Drops the category, part and characteristic names of one language.</summary>
		public void RemoveLang(Language lang)
		{
			int id = (int)lang;
			foreach (var t in new System.Data.DataTable[] { ids.LangInfo, ids.PartLangInfo, pm.pds.Lang })
				foreach (var r in t.Select("iLangID = " + id)) r.Delete();
			ids.AcceptChanges();
			pm.pds.AcceptChanges();
		}

		/// <summary>True when every part has a name and every language a category path, and the characteristics check.</summary>
		public bool Check()
		{
			var s = stream;
			if (s == null || Langs.Length == 0) return false;
			for (int i = 0; i < s.nPartCount; i++)
				if (!new SingleStream(this, i).Check()) return false;
			return true;
		}

		/// <summary>Reads the parts data of a part file. A file without it throws StreamReadException and keeps nStreamType NONE.</summary>
		public void Read(string path, bool bReadGen = true, bool bAllLangs = true, bool bForWrite = false)
		{
			// The flags select nothing in this format: every stream of the file is read whole.
			var info = StreamBase.ReadStream(path, INFO_STREAM);
			var props = StreamBase.ReadStream(path, PROPS_STREAM);
			ids = new InfoDataSet();
			pm = new InfoPropMan();
			StreamBase.Load(ids, info);
			StreamBase.Load(pm.pds, props);
			gs = null;
			var g = new GenStream();
			if (g.HasStream(path))
			{
				g.Read(path);
				gs = g;
			}
			strStreamFilePath = path;
		}

		/// <summary>Writes the parts data into the part file (by default the file it was read from).</summary>
		public void Write(string path = null, bool bWriteGen = true, Version ver = null)
		{
			path = path ?? strStreamFilePath;
			StreamBase.WriteStream(path, INFO_STREAM, StreamBase.Save(ids));
			StreamBase.WriteStream(path, PROPS_STREAM, StreamBase.Save(pm.pds));
			if (bWriteGen && gs != null) gs.Write(path);
			strStreamFilePath = path;
		}

		public bool HasStream(string path) => StreamBase.HasStream(path, INFO_STREAM);

		/// <summary>Removes every parts-data stream from the file.</summary>
		public static void DeleteAll(string path)
		{
			foreach (var name in new[] { INFO_STREAM, PROPS_STREAM, GenStream.NAME, BCStream.NAME, PipingStream.NAME })
				StreamBase.RemoveStream(path, name);
		}

		/// <summary>A category branch with a version node as its last level.</summary>
		public static string BuildCatBranch(string branch, string versionNode) => branch.TrimEnd('\\') + "\\" + versionNode;

		/// <summary>A single-stream copy holding part iPart of this stream.</summary>
		public SMAPInfo Separate(int iPart)
		{
			var si = new SMAPInfo(STREAM_TYPE.SINGLE_STREAM);
			si.ids = new InfoDataSet();
			si.ids.Merge(ids);
			si.pm.pds.Merge(pm.pds);
			si.nStreamType = STREAM_TYPE.SINGLE_STREAM;
			var tables = new System.Data.DataTable[] { si.ids.PartLangInfo, si.ids.PartInfo, si.pm.pds.Part, si.pm.pds.Val };
			foreach (var t in tables)
				foreach (var r in t.Select("iPart <> " + iPart)) r.Delete();
			foreach (var t in tables)
				foreach (var r in t.Select()) r["iPart"] = 0;
			si.ids.AcceptChanges();
			si.pm.pds.AcceptChanges();
			if (gs != null) si.gs = gs.Separate(iPart);
			si.strStreamFilePath = strStreamFilePath;
			return si;
		}

		public void Dispose()
		{
			ids.Dispose();
			pm.pds.Dispose();
			gs?.Dispose();
		}
	}

	/// <summary>What single and multi streams share: the header and the category names per language.</summary>
	public abstract class InfoStream
	{
		public readonly SMAPInfo si;

		protected InfoStream(SMAPInfo si)
		{
			this.si = si;
		}

		public STREAM_TYPE nStreamType => si.nStreamType;

		public StreamHeader SH => new StreamHeader(si.ids.Header.Row);

		public abstract int nPartCount { get; }

		/// <summary>The category names of a language; the language is added when missing.</summary>
		public LangHeader LH(Language lang) => new LangHeader(si.ids.LangInfo.FindByiLangID((int)lang) ?? si.ids.LangInfo.AddLangInfoRow((int)lang, "", ""));

		protected StreamData SDOf(int iPart) => new StreamData(si.ids.PartInfo.FindByiPart(iPart) ?? si.ids.PartInfo.AddPartInfoRow(iPart, 0, Guids.EMPTY_GUID));

		protected LangData LDOf(Language lang, int iPart) =>
			new LangData(si.ids.PartLangInfo.FindByiPartiLangID(iPart, (int)lang) ?? si.ids.PartLangInfo.AddPartLangInfoRow(iPart, (int)lang, "", "", ""));
	}

	public class MultiStream : InfoStream
	{
		public MultiStream(SMAPInfo si) : base(si)
		{
		}

		public override int nPartCount => si.ids.PartInfo.Count;

		public SingleStream this[int iPart] => new SingleStream(si, iPart);

		public StreamData SD(int iPart) => SDOf(iPart);

		public LangData LD(Language lang, int iPart) => LDOf(lang, iPart);
	}

	/// <summary>One part of the stream, shown in a current language (nLangID).</summary>
	public class SingleStream : InfoStream
	{
		private Language? lang;

		public SingleStream(SMAPInfo si, int iPart) : base(si)
		{
			this.iPart = iPart;
		}

		public int iPart { get; }

		public override int nPartCount => 1;

		public Language nLangID => lang ?? si.AnyLang;

		public void SetLangID(Language l) => lang = l;

		public bool HasLang(Language l) => si.HasLang(l);

		public StreamData SD => SDOf(iPart);

		public LangData LD() => LD(nLangID);

		public LangData LD(Language l) => LDOf(l, iPart);

		public LangHeader LH() => LH(nLangID);

		/// <summary>The part name in the current language, else in the first language that has one.</summary>
		public string strAnyPartName()
		{
			if (LD().strPartName.Length > 0) return LD().strPartName;
			return si.Langs.Select(l => LD(l).strPartName).FirstOrDefault(n => n.Length > 0) ?? "";
		}

		/// <summary>True when the part has a name and a category path in every language and its characteristics check.</summary>
		public bool Check()
		{
			foreach (var l in si.Langs)
				if (LH(l).strCatPath.Length == 0 || LD(l).strPartName.Length == 0) return false;
			return si.pm.Check();
		}

		public SMAPInfo Separate() => si.Separate(iPart);
	}

	public class StreamHeader
	{
		private readonly InfoDataSet.HeaderRow r;

		internal StreamHeader(InfoDataSet.HeaderRow r)
		{
			this.r = r;
		}

		public string strPartVersion { get => (string)r["strPartVersion"]; set => r["strPartVersion"] = value ?? ""; }

		/// <summary>The part version; null while none is set.</summary>
		public SmapVersion PartVersion
		{
			get => strPartVersion.Length == 0 ? null : new SmapVersion(strPartVersion);
			set => strPartVersion = value?.ToString() ?? "";
		}

		public DateTime dtPartDate { get => (DateTime)r["dtPartDate"]; set => r["dtPartDate"] = value; }
		public NORM_ID nNormID { get => (NORM_ID)(int)r["nNormID"]; set => r["nNormID"] = (int)value; }
		public CATALOG_ID nCatalogID { get => (CATALOG_ID)(int)r["nCatalogID"]; set => r["nCatalogID"] = (int)value; }
		public string guidCat { get => (string)r["guidCat"]; set => r["guidCat"] = value ?? ""; }
		public string strVisNavCat { get => (string)r["strVisNavCat"]; set => r["strVisNavCat"] = value ?? ""; }
		public string strPreviewCode { get => (string)r["strPreviewCode"]; set => r["strPreviewCode"] = value ?? ""; }
	}

	/// <summary>Priority and GUID of one part.</summary>
	public class StreamData
	{
		private readonly InfoDataSet.PartInfoRow r;

		internal StreamData(InfoDataSet.PartInfoRow r)
		{
			this.r = r;
		}

		public string guidPart { get => r.guidPart; set => r.guidPart = value ?? ""; }
		public int nPriority { get => r.nPriority; set => r.nPriority = value; }
	}

	/// <summary>Category path and specification in one language; the path levels are separated by "\".</summary>
	public class LangHeader
	{
		private readonly InfoDataSet.LangInfoRow r;

		internal LangHeader(InfoDataSet.LangInfoRow r)
		{
			this.r = r;
		}

		public string strCatPath { get => r.strCatPath; set => r.strCatPath = value ?? ""; }
		public string strCatSpec { get => r.strCatSpec; set => r.strCatSpec = value ?? ""; }

		public string[] getCatLevels() => strCatPath.Split(new[] { '\\' }, StringSplitOptions.RemoveEmptyEntries);

		public int getCatLevelSum() => getCatLevels().Length;

		public string strEndCat => getCatLevels().LastOrDefault() ?? "";

		/// <summary>The path of the category's visual navigation: its path without the last level.</summary>
		public string strVisNavPath => string.Join("\\", getCatLevels().Take(Math.Max(0, getCatLevelSum() - 1)));
	}

	/// <summary>Name, file name and folder of one part in one language.</summary>
	public class LangData
	{
		private readonly InfoDataSet.PartLangInfoRow r;

		internal LangData(InfoDataSet.PartLangInfoRow r)
		{
			this.r = r;
		}

		public string strPartName { get => r.strPartName; set => r.strPartName = value ?? ""; }
		public string strPartFileName { get => r.strPartFileName; set => r.strPartFileName = value ?? ""; }
		public string strPartFolder { get => r.strPartFolder; set => r.strPartFolder = value ?? ""; }
	}
}
