/*
 * Translates between property IDs (CAD_ID and FILE_ID) and their names through LocalLRS, falling
 * back to the enum's own text when the lookup throws. Two cached dictionaries map upper-cased
 * English names to IDs and are built on first access. The CAD range ends at
 * CADMaster.GetCadIDMaximum() - 1, so building it or searching it touches the shared CADMaster,
 * while the standard range is fixed at 1 to 8. Name lookups ignore case, try the current language
 * and then each language in turn, and return -1 when nothing matches.
 */
using AlleVia.Common;
using AlleVia.Common.Streams;
using System.Collections.Generic;

namespace AlleVia.SMAP.Base
{


	public partial class PDMCad
	{
		public class Properties
		{
			private static Dictionary<string, CAD_ID> xCADProps;
			private static Dictionary<string, FILE_ID> xSTDProps;

			public static Dictionary<string, CAD_ID> CADPropsEN
			{
				get
				{
					if (xCADProps == null)
					{
						xCADProps = GetCADPropsList();
					}

					return xCADProps;
				}
			}
			public static Dictionary<string, FILE_ID> STDPropsEN
			{
				get
				{
					if (xSTDProps == null)
					{
						xSTDProps = GetSTDPropsList();
					}

					return xSTDProps;
				}
			}
			private static Dictionary<string, CAD_ID> GetCADPropsList()
			{
				Dictionary<string, CAD_ID> xList = null;
				xList = new Dictionary<string, CAD_ID>();
				int i = 0;
				// Both ID 0 and the maximum itself are excluded; a maximum of 10 gives IDs 1
				// through 9.
				for (i = 1; i <= PDMCad.CADMaster.GetCadIDMaximum() - 1; i++)
				{
					// Dictionary.Add throws if two IDs translate to the same upper-cased English
					// name.
					xList.Add(GetCadName((CAD_ID)i, Language.English).ToUpper(), (CAD_ID)i);
				}
				return xList;
			}
			private static Dictionary<string, FILE_ID> GetSTDPropsList()
			{
				Dictionary<string, FILE_ID> xList = null;
				xList = new Dictionary<string, FILE_ID>();
				int i = 0;
				// FILE_ID 1 through 8 inclusive, the same range GetStdPropIDByName searches.
				for (i = 1; i <= 8; i++)
				{
					xList.Add(GetStdName((FILE_ID)i, Language.English).ToUpper(), (FILE_ID)i);
				}
				return xList;
			}

			/// <summary>
			/// The enum's text serves both as resource key and as fallback name, in the default
			/// language.
			/// </summary>
			public static string GetStdName(FILE_ID fid)
			{
				try
				{
					return LocalLRS.GetStr(fid.ToString(), null, Language.Default);
				}
				catch
				{
					return fid.ToString();
				}
			}

			public static string GetStdName(FILE_ID fid, Language lang)
			{
				try
				{
					return LocalLRS.GetMulStr(fid.ToString(), lang);
				}
				catch
				{
					return fid.ToString();
				}
			}

			public static string GetCadName(CAD_ID cid)
			{
				try
				{
					return LocalLRS.GetStr(cid.ToString(), null, Language.Default);
				}
				catch
				{
					return cid.ToString();
				}
			}

			public static string GetCadName(CAD_ID cid, Language lang)
			{
				try
				{
					return LocalLRS.GetMulStr(cid.ToString(), lang);
				}
				catch
				{
					return cid.ToString();
				}
			}

			/// <summary>
			/// The current language is tried first. The loop then tries every language from 1 to
			/// LangSum, which can include the current one again, and returns the first match.
			/// </summary>
			public static CAD_ID GetCadPropIDByName(string sName)
			{
				CAD_ID xRetVal = GetCadPropIDByName(sName, LocalLRS.Lang);
				if (xRetVal != (CAD_ID)(-1))
					return xRetVal;

				for (int i = 1; i <= LocalLRS.LangSum; i++)
				{
					xRetVal = GetCadPropIDByName(sName, (Language)i);
					if (xRetVal != (CAD_ID)(-1))
						return xRetVal;

				}
				return (CAD_ID)(-1);
			}

			public static CAD_ID GetCadPropIDByName(string sName, Language LangID)
			{
				for (int i = 1; i <= PDMCad.CADMaster.GetCadIDMaximum() - 1; i++)
				{//für alle Property-IDs
					if (GetCadName((CAD_ID)i, LangID).ToUpper().Equals(sName.ToUpper()))
					{
						return (CAD_ID)i;
					}
				}
				return (CAD_ID)(-1);
			}

			public static FILE_ID GetStdPropIDByName(string sName)
			{
				FILE_ID xRetVal = GetStdPropIDByName(sName, LocalLRS.Lang);
				if (xRetVal != (FILE_ID)(-1))
					return xRetVal;

				for (int i = 1; i <= LocalLRS.LangSum; i++)
				{
					xRetVal = GetStdPropIDByName(sName, (Language)i);
					if (xRetVal != (FILE_ID)(-1))
						return xRetVal;

				}
				return (FILE_ID)(-1);
			}

			public static FILE_ID GetStdPropIDByName(string sName, Language LangID)
			{
				// This limit must stay in step with the fixed range in GetSTDPropsList.
				int MaxCadID = 8;
				for (int i = 1; i <= MaxCadID; i++)
				{//für alle Property-IDs
					if (GetStdName((FILE_ID)i, LangID).ToUpper().Equals(sName.ToUpper()))
					{
						return (FILE_ID)i;
					}
				}
				return (FILE_ID)(-1);
			}
		}
	}
}
