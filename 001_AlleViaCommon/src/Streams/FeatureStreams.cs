/*
 * Each class here keeps one kind of parts data in a typed DataSet. Each names its stream and hands
 * its DataSet to StreamBase through StreamName and Data. Rows carry a variant or part number, and
 * Separate copies the rows of one number into a new stream, renumbered to 0. BCStream and
 * PipingStream turn rows into PropItem subclasses in GetItem and write them back in SetItem,
 * adding any missing row first.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.Common.Streams
{
	/// <summary>Generation data of a family: the CAD variables and thread features of each variant.</summary>
	public class GenStream : StreamBase
	{
		internal const string NAME = "SMAPGen";

		public GenStreamSet gds = new GenStreamSet();

		protected override string StreamName => NAME;

		protected override DataSet Data => gds;

		/// <summary>Thread feature name to thread value, for one variant.</summary>
		public Dictionary<string, string> GetThreadValues(int idVariant) =>
			gds.Threads.Select("idVariant = " + idVariant).Cast<GenStreamSet.ThreadsRow>().ToDictionary(r => r.strFeature, r => r.strValue);

		internal GenStream Separate(int idVariant)
		{
			var g = new GenStream();
			// Only the Vars and Threads rows of the variant are copied, each renumbered to variant
			// 0.
			foreach (GenStreamSet.VarsRow r in gds.Vars.Select("idVariant = " + idVariant)) g.gds.Vars.AddVarsRow(r.strVariable, 0, r.nValue, r.strUnit);
			foreach (GenStreamSet.ThreadsRow r in gds.Threads.Select("idVariant = " + idVariant)) g.gds.Threads.AddThreadsRow(0, r.strFeature, r.strValue);
			return g;
		}
	}

	/// <summary>Fastener feature data: the attribute values of one fastener class per part.</summary>
	public class BCStream : StreamBase
	{
		internal const string NAME = "SMAPBC";

		public enum BC_CLASS
		{
			CLASS_NONE = 0,
			CLASS_GROUP_A = 1,
			CLASS_GROUP_B = 2,
			CLASS_GROUP_C = 3,
			CLASS_GROUP_D = 4,
			CLASS_GROUP_E = 5
		}

		/// <summary>Attributes; each belongs to one class (see ClassAttrs).</summary>
		public enum BC_ATTR
		{
			A_DIAMETER = 1,
			A_LENGTH = 2,
			A_THREAD_LENGTH = 3,
			B_DIAMETER = 4,
			B_LENGTH = 5,
			C_DIAMETER = 6,
			C_LENGTH = 7,
			D_DIAMETER = 8,
			D_HEIGHT = 9,
			E_DIAMETER = 10,
			E_OUTER_DIAMETER = 11,
			E_THICKNESS = 12
		}

		/// <summary>
		/// bcClass finds the class by looking up the first row's attribute here. So each attribute
		/// must appear in exactly one list. CLASS_NONE has an empty list and never matches.
		/// </summary>
		private static readonly Dictionary<BC_CLASS, BC_ATTR[]> attrs = new Dictionary<BC_CLASS, BC_ATTR[]>
		{
			{ BC_CLASS.CLASS_NONE, new BC_ATTR[0] },
			{ BC_CLASS.CLASS_GROUP_A, new[] { BC_ATTR.A_DIAMETER, BC_ATTR.A_LENGTH, BC_ATTR.A_THREAD_LENGTH } },
			{ BC_CLASS.CLASS_GROUP_B, new[] { BC_ATTR.B_DIAMETER, BC_ATTR.B_LENGTH } },
			{ BC_CLASS.CLASS_GROUP_C, new[] { BC_ATTR.C_DIAMETER, BC_ATTR.C_LENGTH } },
			{ BC_CLASS.CLASS_GROUP_D, new[] { BC_ATTR.D_DIAMETER, BC_ATTR.D_HEIGHT } },
			{ BC_CLASS.CLASS_GROUP_E, new[] { BC_ATTR.E_DIAMETER, BC_ATTR.E_OUTER_DIAMETER, BC_ATTR.E_THICKNESS } }
		};

		public static readonly BC_CLASS[] AllClasses = { BC_CLASS.CLASS_GROUP_A, BC_CLASS.CLASS_GROUP_B, BC_CLASS.CLASS_GROUP_C, BC_CLASS.CLASS_GROUP_D, BC_CLASS.CLASS_GROUP_E };

		public static BC_ATTR[] ClassAttrs(BC_CLASS c) => attrs[c];

		/// <summary>
		/// CLASS_GROUP_A becomes "GROUP A".
		/// </summary>
		public static string ClassToString(BC_CLASS c) => c.ToString().Replace("CLASS_", "").Replace('_', ' ');

		/// <summary>
		/// Substring(2) drops the one-letter class prefix and its underscore, so E_OUTER_DIAMETER
		/// becomes "OUTER DIAMETER".
		/// </summary>
		public static string AttrToString(BC_ATTR a) => a.ToString().Substring(2).Replace('_', ' ');

		public static void Remove(string path) => RemoveStream(path, NAME);

		public BCDataSet bcs = new BCDataSet();

		protected override string StreamName => NAME;

		protected override DataSet Data => bcs;

		/// <summary>The class whose attributes the stream holds.</summary>
		public BC_CLASS bcClass => bcs.Var.Count == 0 ? BC_CLASS.CLASS_NONE : attrs.First(c => c.Value.Contains((BC_ATTR)bcs.Var[0].idAttr)).Key;

		public string bcClassName => ClassToString(bcClass);

		/// <summary>
		/// An empty table also counts as single.
		/// </summary>
		public bool IsSingle => bcs.Var.Rows.Cast<BCDataSet.VarRow>().All(r => r.iPart == 0);

		public BCItem GetItem(BC_ATTR a, int iPart)
		{
			var p = new BCItem(a, iPart);
			// If there is no row, the item keeps the BCItem defaults: mm, value 0 and an empty
			// text.
			var r = bcs.Var.FindByiPartidAttr(iPart, (int)a);
			if (r != null)
			{
				p.nUnit = (UNIT)r.nUnit;
				p.vals[0] = r.numVal;
				p.strVal = r.strVal;
				p.nValFormat = (VAL_FORMAT)r.nValFormat;
			}
			return p;
		}

		public void SetItem(BCItem p)
		{
			// A missing row is added with placeholder values, which the next lines overwrite.
			var r = bcs.Var.FindByiPartidAttr(p.iPart, p.iProp) ?? bcs.Var.AddVarRow(p.iPart, p.iProp, "", 0, 0, 0);
			r.strVal = p.strVal;
			r.numVal = p.vals[0];
			r.nValFormat = (int)p.nValFormat;
			r.nUnit = (int)p.nUnit;
		}

		/// <summary>A single-part copy holding part iPart.</summary>
		public BCStream Separate(int iPart)
		{
			var b = new BCStream();
			foreach (BCDataSet.VarRow r in bcs.Var.Select("iPart = " + iPart)) b.bcs.Var.AddVarRow(0, r.idAttr, r.strVal, r.numVal, r.nValFormat, r.nUnit);
			return b;
		}

		/// <summary>A fastener attribute: a length in mm unless set otherwise.</summary>
		public class BCItem : PropItem
		{
			public BCItem(BC_ATTR a, int iPart) : base((int)a, iPart)
			{
				strName = AttrToString(a);
				nPropClass = PROP_CLASS.BC;
				nUnitClass = UNIT_CLASS.uccDistance;
				nUnit = UNIT.MM;
			}
		}
	}

	/// <summary>Piping data: the connection points (coordinate systems) of a part and their attribute values.</summary>
	public class PipingStream : StreamBase
	{
		internal const string NAME = "SMAPPiping";

		/// <summary>
		/// These are parallel arrays indexed by attribute number 0..5. DN (2) and INSERTION (4) are
		/// distances, so they take the default length unit.
		/// </summary>
		private static readonly string[] attrNames = { "IO", "CONNECTION", "DN", "PN", "INSERTION", "STANDARD" };
		private static readonly UNIT_CLASS[] attrClasses = { UNIT_CLASS.COUNTER, UNIT_CLASS.LENTEXT, UNIT_CLASS.uccDistance, UNIT_CLASS.uccOther, UNIT_CLASS.uccDistance, UNIT_CLASS.LENTEXT };
		/// <summary>
		/// This is static, so it is shared by every PipingStream. A change reaches only streams and
		/// default items built afterwards, not Attr rows that already exist.
		/// </summary>
		private static UNIT defaultLengthUnit = UNIT.MM;

		/// <summary>The length unit of the default length attributes (2 and 4).</summary>
		public static void SetDefaultLengthUnit(UNIT u) => defaultLengthUnit = u;

		private static UNIT DefaultUnit(int a) => attrClasses[a] == UNIT_CLASS.uccDistance ? defaultLengthUnit : UNIT.NONE;

		/// <summary>Connection points come in pairs: INPUT_POINT_n and OUTPUT_POINT_n.</summary>
		public static string DefaultCSName(int iCS) => (iCS % 2 == 0 ? "INPUT_POINT_" : "OUTPUT_POINT_") + (iCS / 2 + 1);

		public static string DefaultAttrName(int a) => attrNames[a];

		public static void Remove(string path) => RemoveStream(path, NAME);

		public PipingStreamSet pps = new PipingStreamSet();

		public PipingStream()
		{
		}

		/// <summary>A stream with nCS connection points and the default attributes.</summary>
		public PipingStream(int nCS)
		{
			// With nCS = 3 the points are INPUT_POINT_1, OUTPUT_POINT_1 and INPUT_POINT_2.
			for (int c = 0; c < nCS; c++) pps.CS.AddCSRow(c, DefaultCSName(c));
			for (int a = 0; a < attrNames.Length; a++) pps.Attr.AddAttrRow(attrNames[a], (int)attrClasses[a], (int)DefaultUnit(a));
		}

		protected override string StreamName => NAME;

		protected override DataSet Data => pps;

		public bool IsSingle => pps.Var.Rows.Cast<PipingStreamSet.VarRow>().All(r => r.iPart == 0);

		public PipingItem GetItem(int iCS, string strAttr, int iPart)
		{
			// The attribute must already have an Attr row, because its unit class and unit are
			// read from that row.
			var a = pps.Attr.FindBystrAttr(strAttr);
			// The attribute's position among the Attr rows becomes the index a used in iProp.
			var p = new PipingItem(iCS, strAttr, Array.IndexOf(pps.Attr.Rows.Cast<DataRow>().ToArray(), a), iPart)
			{
				nUnitClass = (UNIT_CLASS)a.nUnitClass,
				nUnit = (UNIT)a.nUnit
			};
			var r = pps.Var.FindByiPartiCSstrAttr(iPart, iCS, strAttr);
			if (r != null)
			{
				p.vals[0] = r.numVal;
				p.strVal = r.strVal;
				p.nValFormat = (VAL_FORMAT)r.nValFormat;
			}
			return p;
		}

		public void SetItem(PipingItem p)
		{
			// Attr rows are shared by all points and parts, so setting the unit here changes it
			// for this attribute everywhere in the stream.
			var a = pps.Attr.FindBystrAttr(p.strAttr) ?? pps.Attr.AddAttrRow(p.strAttr, (int)p.nUnitClass, (int)p.nUnit);
			a.nUnitClass = (int)p.nUnitClass;
			a.nUnit = (int)p.nUnit;
			// A point that has no CS row yet gets one with its default name.
			if (pps.CS.FindByiCS(p.iCS) == null) pps.CS.AddCSRow(p.iCS, DefaultCSName(p.iCS));
			var r = pps.Var.FindByiPartiCSstrAttr(p.iPart, p.iCS, p.strAttr) ?? pps.Var.AddVarRow(p.iPart, p.iCS, p.strAttr, "", 0, 0);
			r.strVal = p.strVal;
			r.numVal = p.vals[0];
			r.nValFormat = (int)p.nValFormat;
		}

		/// <summary>A single-part copy holding part iPart.</summary>
		public PipingStream Separate(int iPart)
		{
			var p = new PipingStream();
			// The CS and Attr tables are copied whole, so point names and attribute units carry
			// over. Only the Var rows are filtered by part.
			p.pps.Merge(pps.CS);
			p.pps.Merge(pps.Attr);
			foreach (PipingStreamSet.VarRow r in pps.Var.Select("iPart = " + iPart)) p.pps.Var.AddVarRow(0, r.iCS, r.strAttr, r.strVal, r.numVal, r.nValFormat);
			return p;
		}

		/// <summary>One attribute of one connection point; iProp is iCS * 10 + the attribute's index.</summary>
		public class PipingItem : PropItem
		{
			public readonly int iCS;
			public readonly string strAttr;

			/// <summary>
			/// For example, point 2 with attribute DN (index 2) gives iProp 22. The ids stay
			/// distinct only while there are fewer than 10 attributes.
			/// </summary>
			public PipingItem(int iCS, string strAttr, int a, int iPart) : base(iCS * 10 + a, iPart)
			{
				this.iCS = iCS;
				this.strAttr = strAttr;
				strName = strAttr;
				nPropClass = PROP_CLASS.PIPING;
			}
		}

		/// <summary>Default attribute a (0..5) of connection point iCS, with its default unit class and unit.</summary>
		public class DefaultPipingItem : PipingItem
		{
			/// <summary>
			/// Here a is the position in the default arrays. It matches the Attr row index only
			/// when the rows are in the default order, as the PipingStream(nCS) constructor adds
			/// them.
			/// </summary>
			public DefaultPipingItem(int iCS, int a, int iPart) : base(iCS, attrNames[a], a, iPart)
			{
				nUnitClass = attrClasses[a];
				nUnit = DefaultUnit(a);
			}
		}
	}
}
