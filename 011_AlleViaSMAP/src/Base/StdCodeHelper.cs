using System.Collections.Specialized;
using System.Data;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.Base
{
	/// <summary>
	/// The standard part types (codes whose levels are joined by dots, "7.1"; the first level is the
	/// top code) and what the annotations folder of the standard folder keeps for them in
	/// PartTypes.xml: the texts of the codes per language with their catalogue, and the
	/// characteristics each part type needs. The pictures of the part types lie beside it.
	/// </summary>
	public static class StdCodeHelper
	{
		private static DataSet m_ds;

		private static DataSet ds
		{
			get
			{
				if (m_ds == null)
				{
					m_ds = new DataSet("PartTypes");
					m_ds.Tables.Add("Code").Columns.AddRange(new[] { new DataColumn("code"), new DataColumn("lang", typeof(int)), new DataColumn("text"), new DataColumn("catalog", typeof(int)) });
					m_ds.Tables.Add("Char").Columns.AddRange(new[] { new DataColumn("code"), new DataColumn("name") });
					string path = FileServer.BuildPath(FileServer.BuildPath(Settings.StandardFoldersAll[0], "Annotations"), "PartTypes.xml");
					if (FileServer.FileExists(path))
						m_ds.ReadXml(path, XmlReadMode.IgnoreSchema);
				}
				return m_ds;
			}
		}

		private static string Quote(string s) => "'" + s.Replace("'", "''") + "'";

		/// <summary>"7.1.2" gives "7".</summary>
		public static string GetTopNode(string code) => code.Split('.')[0];

		/// <summary>"7.1.2" gives "2".</summary>
		public static string GetNodeEnd(string code) => code.Substring(code.LastIndexOf('.') + 1);

		/// <summary>The code's text in the language (the UI language when none is given), led by the code when bWithCode; the code itself when it has no text.</summary>
		public static string GetNodeText(string code, bool bWithCode = false, Language lang = Language.Default)
		{
			if (lang == Language.Default)
				lang = LocalLRS.Lang;
			DataRow r = ds.Tables["Code"].Select("code = " + Quote(code) + " AND lang = " + (int)lang).FirstOrDefault();
			if (r == null)
				return code;
			return bWithCode ? code + " " + r["text"] : (string)r["text"];
		}

		/// <summary>Text to code of the top code and every code below it, the top code first.</summary>
		public static OrderedDictionary GetPartTypesByTopCode(string top, bool bWithCode, Language lang)
		{
			var d = new OrderedDictionary { { GetNodeText(top, bWithCode, lang), top } };
			foreach (string code in Codes("code LIKE " + Quote(top + ".%")))
				if (!d.Contains(GetNodeText(code, bWithCode, lang)))
					d.Add(GetNodeText(code, bWithCode, lang), code);
			return d;
		}

		/// <summary>Text to code of the part types of a catalogue.</summary>
		public static OrderedDictionary GetPartTypesByCatalog(CATALOG_ID catalog, bool bWithCode)
		{
			var d = new OrderedDictionary();
			foreach (string code in Codes("catalog = " + (int)catalog))
				if (!d.Contains(GetNodeText(code, bWithCode)))
					d.Add(GetNodeText(code, bWithCode), code);
			return d;
		}

		/// <summary>The characteristics the part type needs.</summary>
		public static string[] GetChars(string partType) =>
			ds.Tables["Char"].Select("code = " + Quote(partType)).Select(r => (string)r["name"]).ToArray();

		private static string[] Codes(string filter) =>
			ds.Tables["Code"].Select(filter).Select(r => (string)r["code"]).Distinct().ToArray();
	}
}
