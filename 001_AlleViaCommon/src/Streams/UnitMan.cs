using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace AlleVia.Common.Streams
{
	/// <summary>
	/// Unit classes, units and values. A value is kept in the base unit of its class (mm, rad, mm², kg,
	/// pieces) and shown in a unit of the class; dates are kept as OLE dates, booleans as 1 and 0. Numbers
	/// are written with a decimal point; a comma is read as one.
	/// </summary>
	public class UnitMan
	{
		private class U
		{
			public UNIT Unit;
			public UNIT_CLASS Class;
			public string Symbol;
			public double Factor;
		}

		private static readonly U[] units =
		{
			new U { Unit = UNIT.MM, Class = UNIT_CLASS.uccDistance, Symbol = "mm", Factor = 1 },
			new U { Unit = UNIT.INCH, Class = UNIT_CLASS.uccDistance, Symbol = "in", Factor = 25.4 },
			new U { Unit = UNIT.INCH_GER, Class = UNIT_CLASS.uccDistance, Symbol = "Zoll", Factor = 25.4 },
			new U { Unit = UNIT.RADIAN, Class = UNIT_CLASS.uccAngle, Symbol = "rad", Factor = 1 },
			new U { Unit = UNIT.DEGREE, Class = UNIT_CLASS.uccAngle, Symbol = "°", Factor = Math.PI / 180 },
			new U { Unit = UNIT.DEGREE_GER, Class = UNIT_CLASS.uccAngle, Symbol = "Grad", Factor = Math.PI / 180 },
			new U { Unit = UNIT.PIECE, Class = UNIT_CLASS.COUNTER, Symbol = "pcs", Factor = 1 }
		};

		private static readonly Dictionary<UNIT_CLASS, string> baseSymbols = new Dictionary<UNIT_CLASS, string>
		{
			{ UNIT_CLASS.uccDistance, "mm" }, { UNIT_CLASS.uccAngle, "rad" }, { UNIT_CLASS.uccSurfaceArea, "mm²" },
			{ UNIT_CLASS.uccMass, "kg" }, { UNIT_CLASS.COUNTER, "pcs" }
		};

		/// <summary>Factor from SI to the base unit.</summary>
		private static readonly Dictionary<UNIT_CLASS, double> siFactors = new Dictionary<UNIT_CLASS, double>
		{
			{ UNIT_CLASS.uccDistance, 1000 }, { UNIT_CLASS.uccSurfaceArea, 1e6 }
		};

		private static readonly Dictionary<UNIT_CLASS, string> classNames = new Dictionary<UNIT_CLASS, string>
		{
			{ UNIT_CLASS.UC_UNDEFINED, "" }, { UNIT_CLASS.uccNone, "None" }, { UNIT_CLASS.LENTEXT, "Text" },
			{ UNIT_CLASS.uccDistance, "Length" }, { UNIT_CLASS.uccAngle, "Angle" }, { UNIT_CLASS.uccSurfaceArea, "Area" },
			{ UNIT_CLASS.uccMass, "Mass" }, { UNIT_CLASS.uccOther, "Number" }, { UNIT_CLASS.COUNTER, "Counter" },
			{ UNIT_CLASS.U_DATE, "Date" }, { UNIT_CLASS.BOOLEAN, "Boolean" }, { UNIT_CLASS.UNIT_CLASS_ENUM, "Enumeration" },
			{ UNIT_CLASS.DocNumProcess, "Document number" }, { UNIT_CLASS.UC_USER, "User" }
		};

		/// <summary>Unit names of the languages that do not write the symbols.</summary>
		private static readonly Dictionary<string, string> chinese = new Dictionary<string, string>
		{
			{ "mm", "毫米" }, { "in", "英寸" }, { "°", "度" }, { "rad", "弧度" }
		};

		private static readonly CultureInfo inv = CultureInfo.InvariantCulture;

		public static string UnitClassToString(UNIT_CLASS uc) => classNames.TryGetValue(uc, out var s) ? s : uc.ToString();

		/// <summary>The class of a name; an unknown or empty name gives UC_UNDEFINED.</summary>
		public static UNIT_CLASS UnitClassFromString(string s)
		{
			foreach (var p in classNames)
				if (p.Value.Length > 0 && string.Equals(p.Value, s, StringComparison.OrdinalIgnoreCase)) return p.Key;
			return UNIT_CLASS.UC_UNDEFINED;
		}

		/// <summary>The class names to choose from, separated by "|".</summary>
		public static string AllUnitClassStrings() => string.Join("|", classNames.Values.Where(v => v.Length > 0));

		public static List<UNIT> AllUnits(UNIT_CLASS uc) => units.Where(u => u.Class == uc).Select(u => u.Unit).ToList();

		public static string AllUnitStrings(UNIT_CLASS uc) => string.Join("|", AllUnits(uc).Select(u => UnitToString(uc, u)));

		/// <summary>The unit's symbol; STANDARD is the base unit of the class, NONE and user units have none.</summary>
		public static string UnitToString(UNIT_CLASS uc, UNIT unit, Language lang = Language.Default)
		{
			if (unit == UNIT.STANDARD) return baseSymbols.TryGetValue(uc, out var b) ? b : "";
			return units.FirstOrDefault(u => u.Unit == unit)?.Symbol ?? "";
		}

		/// <summary>Sets class and unit from a unit symbol; a text no unit has throws InvalidFractionException.</summary>
		public static void UnitFromString(string s, ref UNIT_CLASS uc, ref UNIT unit)
		{
			var t = (s ?? "").Trim();
			if (t.Length == 0)
			{
				unit = UNIT.NONE;
				return;
			}
			var u = units.FirstOrDefault(x => string.Equals(x.Symbol, t, StringComparison.OrdinalIgnoreCase));
			if (u != null)
			{
				uc = u.Class;
				unit = u.Unit;
				return;
			}
			var c = baseSymbols.FirstOrDefault(p => p.Value == t);
			if (c.Value == null) throw new InvalidFractionException("unknown unit '" + s + "'");
			uc = c.Key;
			unit = UNIT.STANDARD;
		}

		public static VAR_TYPE UnitClassVarType(UNIT_CLASS uc)
		{
			switch (uc)
			{
				case UNIT_CLASS.uccDistance:
				case UNIT_CLASS.uccAngle:
				case UNIT_CLASS.uccSurfaceArea:
				case UNIT_CLASS.uccMass:
				case UNIT_CLASS.uccOther:
					return VAR_TYPE.VT_R4;
				case UNIT_CLASS.COUNTER:
				case UNIT_CLASS.DocNumProcess:
					return VAR_TYPE.VT_I4;
				case UNIT_CLASS.U_DATE:
					return VAR_TYPE.VT_DATE;
				case UNIT_CLASS.BOOLEAN:
					return VAR_TYPE.BOOLEAN;
				default:
					return VAR_TYPE.VT_BSTR;
			}
		}

		public static string TypeToString(VAR_TYPE t)
		{
			switch (t)
			{
				case VAR_TYPE.VT_I4: return "Integer";
				case VAR_TYPE.VT_R4: return "Number";
				case VAR_TYPE.VT_DATE: return "Date";
				case VAR_TYPE.BOOLEAN: return "Boolean";
				default: return "Text";
			}
		}

		public static bool IsNumStr(string s) => double.TryParse((s ?? "").Trim().Replace(',', '.'), NumberStyles.Float, inv, out _);

		private static double Factor(UNIT_CLASS uc, UNIT unit) => units.FirstOrDefault(u => u.Unit == unit && u.Class == uc)?.Factor ?? 1;

		/// <summary>A value given in SI (m, rad, m², kg) in the base unit of its class.</summary>
		public static double ValueFromSI(double value, UNIT_CLASS uc) => siFactors.TryGetValue(uc, out var f) ? value * f : value;

		/// <summary>A base-unit value in the given unit.</summary>
		public static object ValueToUnit(double value, UNIT_CLASS uc, UNIT unit) => value / Factor(uc, unit);

		/// <summary>
		/// Reads a value written in the given unit, or with the symbol of another unit of its class after it,
		/// into the base unit. Dates give a DateTime, booleans 1 or 0, texts the text; a number with a
		/// fraction ("1 1/2") is read too, and a fraction that is not one throws InvalidFractionException.
		/// </summary>
		public static object ValueFromStringAndUnit(string s, UNIT_CLASS uc, UNIT unit, ref VAL_FORMAT fmt)
		{
			var t = (s ?? "").Trim();
			switch (UnitClassVarType(uc))
			{
				case VAR_TYPE.VT_BSTR:
					fmt = VAL_FORMAT.STRING;
					return s;
				case VAR_TYPE.VT_DATE:
					fmt = VAL_FORMAT.GENERAL;
					return DateTime.Parse(t, inv);
				case VAR_TYPE.BOOLEAN:
					fmt = VAL_FORMAT.VAL_FORMAT_BOOL;
					return t == "1" || bool.Parse(t == "0" ? "false" : t) ? 1.0 : 0.0;
			}
			fmt = VAL_FORMAT.VF_DECIMAL;
			var u = units.Where(x => x.Class == uc).OrderByDescending(x => x.Symbol.Length).FirstOrDefault(x => t.EndsWith(x.Symbol, StringComparison.OrdinalIgnoreCase));
			if (u != null)
			{
				t = t.Substring(0, t.Length - u.Symbol.Length).Trim();
				unit = u.Unit;
				fmt = VAL_FORMAT.VF_SUFFIXED;
			}
			return ParseNumber(t) * Factor(uc, unit);
		}

		/// <summary>Reads a value with a unit symbol after it; the symbol sets class and unit, a bare number has no unit.</summary>
		public static object ValueFromString(string s, ref UNIT_CLASS uc, ref UNIT unit, ref VAL_FORMAT fmt)
		{
			var t = (s ?? "").Trim();
			int i = t.Length;
			while (i > 0 && !char.IsDigit(t[i - 1]) && t[i - 1] != '.') i--;
			var sym = t.Substring(i).Trim();
			if (i == 0)
			{
				uc = UNIT_CLASS.LENTEXT;
				unit = UNIT.NONE;
				fmt = VAL_FORMAT.STRING;
				return s;
			}
			if (sym.Length == 0)
			{
				uc = UNIT_CLASS.uccOther;
				unit = UNIT.NONE;
			}
			else UnitFromString(sym, ref uc, ref unit);
			return ValueFromStringAndUnit(t.Substring(0, i), uc, unit, ref fmt);
		}

		/// <summary>Writes a base-unit value in the given unit.</summary>
		public static string ValueToString(object value, UNIT_CLASS uc, UNIT unit, VAL_FORMAT fmt)
		{
			switch (UnitClassVarType(uc))
			{
				case VAR_TYPE.VT_BSTR:
					return Convert.ToString(value, inv);
				case VAR_TYPE.VT_DATE:
					return (value is DateTime d ? d : DateTime.FromOADate(Convert.ToDouble(value))).ToString("d", inv);
				case VAR_TYPE.BOOLEAN:
					return (Convert.ToDouble(value) != 0).ToString();
			}
			return Math.Round(Convert.ToDouble(value) / Factor(uc, unit), 9).ToString("0.#########", inv);
		}

		/// <summary>A unit written in the symbols into the way a language writes it.</summary>
		public static string TranslateUnit(string unit, Language lang) => lang == Language.zh_cn && chinese.TryGetValue(unit ?? "", out var t) ? t : unit;

		/// <summary>A unit written the way a language writes it back into the symbols.</summary>
		public static string TranslateUnitBack(string unit, Language lang) => lang == Language.zh_cn ? chinese.FirstOrDefault(p => p.Value == unit).Key ?? unit : unit;

		private static double ParseNumber(string t)
		{
			t = t.Replace(',', '.');
			var parts = t.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
			double whole = 0;
			var frac = parts.Length > 0 ? parts[parts.Length - 1] : "";
			if (frac.Contains("/"))
			{
				if (parts.Length > 2) throw new InvalidFractionException(t);
				if (parts.Length == 2) whole = double.Parse(parts[0], inv);
				var nd = frac.Split('/');
				if (nd.Length != 2 || !double.TryParse(nd[0], NumberStyles.Float, inv, out var n) || !double.TryParse(nd[1], NumberStyles.Float, inv, out var d) || d == 0)
					throw new InvalidFractionException(t);
				return whole + (whole < 0 ? -n / d : n / d);
			}
			return double.Parse(t, NumberStyles.Float, inv);
		}
	}
}
