/*
 * Lazily creates and caches one shared CADClient, initialised once through General.InitCAD, and
 * converts CAD_TYPE values to and from the names in a fixed table by their position, matching
 * names without regard to case.
 */
using AlleVia.Common.Streams;
using System;

namespace AlleVia.SMAP.Base.Cad
{
	public class CadServer
	{
		private static CADClient XCad;
		public static CADClient CADMan
		{
			get
			{
				if (XCad == null)
				{
					XCad = new CADClient();
					General.InitCAD(XCad);
				}
				return XCad;
			}
			set
			{
				XCad = value;
			}
		}


		/// <summary>
		/// Position in this array is the CAD_TYPE value, with position 0 the empty name, so
		/// CadToString throws for any value outside 0 to 5.
		/// </summary>
		private static string[] strCadStrings = new string[] { "", "SolidEdge", "InsightConnect", "SolidEdgeOffice", "SolidWorks", "Inventor" };
		public const byte CAD_SUM = 5;

		public static string CadToString(CAD_TYPE nCadType)
		{
			return strCadStrings[(int)nCadType];
		}

		public static CAD_TYPE CadFromString(string strCadType)
		{
			int i = 0;
			for (i = 0; i <= strCadStrings.Length - 1; i++)
			{
				if (strCadStrings[i].ToUpper() == strCadType.ToUpper())
				{
					return (CAD_TYPE)i;
				}
			}
			throw new CADException("unknown symbol='" + strCadType + "'");
		}
	}
}
