/*
 * Holds a SMAP property value with its property class and unit, converting between the stored
 * numbers and text and display strings through UnitMan. DisplayValue chooses its path by
 * PropClass: integer and double values go through objValue, which picks DBL, STR, BOOL or DAT by
 * the VarType that UnitClass maps to, while PROP_PARM intervals keep their bounds in numeric slots
 * 0 and 1 with the text in StrVal.
 */
using System;
using Microsoft.VisualBasic;
using AlleVia.Base;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
	/// <summary>
	/// Definice načitatelné hodnoty SMAP
	/// </summary>
	public class SMAPValueDef : ValueDef
	{
		public PROP_CLASS PropClass = PROP_CLASS.PROP_NONE;
		public UNIT_CLASS UnitClass = UNIT_CLASS.UC_UNDEFINED;
		public UNIT Unit;
		public string CustomUnit = "";
		
		/// <summary>
		/// Class and unit come from the property definition; format, both numeric slots and the
		/// text come from the value.
		/// </summary>
		public SMAPValueDef(I_SMAPProperty sd, I_Value sv) 
		{
			PropClass = sd.SmapType;
			UnitClass = sd.UnitClass;
			Unit = sd.Unit;

			ValFormat = sv.ValFormat;
			NumVal = sv.GetNumVal(0);
			SetNumVal(1, sv.GetNumVal(1));
			StrVal = sv.StrVal;


		}

		public VAR_TYPE VarType
		{
			get
			{
				return UnitMan.UnitClassVarType(UnitClass);
			}
		}

		public string DisplayType
		{
			get
			{
				try
				{
					return (UnitMan.TypeToString(VarType));
				}
				catch
				{
					return (VarType.ToString());
				}
			}
		}

		public string DisplayUnit
		{
			set
			{
				if (string.IsNullOrEmpty(value))
				{
					UnitClass = UNIT_CLASS.UC_UNDEFINED;
					Unit = UNIT.UNKNOWN_UNIT;
				}
				// no unit
				else if (value == "-")
				{
					UnitClass = UNIT_CLASS.COUNTER;
					Unit = UNIT.PIECE;
				}
				else
				{
					try
					{
						// An InvalidFractionException turns the text into a user unit; any other
						// exception from parsing propagates.
						UnitMan.UnitFromString(value, ref UnitClass, ref Unit);
					}
					catch (InvalidFractionException)
					{
						{
							Unit = UNIT.USER_UNIT;
							UnitClass = UNIT_CLASS.UC_USER;
						}
					}

					// The text is kept as CustomUnit only when the resulting unit is USER_UNIT,
					// and the getter returns it for UC_USER.
					if (Unit == UNIT.USER_UNIT)
					{
						CustomUnit = value;
					}

				}
			}
			get
			{
				if (UnitClass == UNIT_CLASS.UC_USER)
				{
					return CustomUnit;
				}
				else
				{
					return UnitMan.UnitToString(UnitClass, Unit);
				}
			}
		}

		public string DisplayValue
		{
			set
			{
				switch (PropClass)
				{
					case PROP_CLASS.PC_INTEGER:
					case PROP_CLASS.PC_DOUBLE:
						// The non-short-circuit | evaluates both sides; an undefined class or an
						// unknown unit lets the parser detect unit and format from the text.
						if (UnitClass == UNIT_CLASS.UC_UNDEFINED | Unit == UNIT.UNKNOWN_UNIT)
						{
							// find typ
							objValue = UnitMan.ValueFromString(value, ref UnitClass, ref Unit, ref m_ValFormat);
						}
						else
						{
							// conversion exception is better than changing the unit
							objValue = UnitMan.ValueFromStringAndUnit(value, UnitClass, Unit, ref m_ValFormat);
						}

						// For expression text the raw input is kept in StrVal, which the getter
						// then returns unchanged.
						if (ValFormat == VAL_FORMAT.EXPRESION_TEXT)
						{
							StrVal = value;
						}
						break;
					case PROP_CLASS.PROP_PARM:
						var o = new SmapInterval(value);
						// A NaN bound means the text could not be parsed, so this check throws.
						if (double.IsNaN(o.LBound) | double.IsNaN(o.UBound))
							throw new InvalidCastException("cannot parse interval='" + value + "'");

						SetNumVal(0, o.LBound);
						SetNumVal(1, o.UBound);
						StrVal = o.ToString();
						break;
					default:
						// PROP_NONE lands here and throws, although the getter returns an empty
						// string for it.
						throw new NotSupportedException("pc=" + PropClass);
				}
			}
			get
			{
				switch (PropClass)
				{
					case PROP_CLASS.PROP_NONE:
						return "";
					case PROP_CLASS.PC_INTEGER:
					case PROP_CLASS.PC_DOUBLE:
						if (VarType == VAR_TYPE.BOOLEAN)
						{
							try
							{
								// Booleans are shown as a localized string looked up by "True" or
								// "False", falling back to that text.
								return LocalLRS.GetStr(BOOL.ToString());
							}
							catch
							{
								return BOOL.ToString();
							}
						}

						if (ValFormat == VAL_FORMAT.EXPRESION_TEXT)
						{
							return StrVal;
						}
						else
						{
							return UnitMan.ValueToString(objValue, UnitClass, Unit, ValFormat);
						}
					case PROP_CLASS.PROP_PARM:
						// Strings.Len treats null as length 0; text of 3 or more characters is
						// taken as the formatted interval, otherwise the interval is rebuilt from
						// slots 0 and 1 converted to the unit.
						if (Strings.Len(StrVal) >= 3)
						{
							return StrVal;
						}
						else
						{
							{
								return new Interval(
									Convert.ToDouble(UnitMan.ValueToUnit(GetNumVal(0), UnitClass, Unit)),
									Convert.ToDouble(UnitMan.ValueToUnit(GetNumVal(1), UnitClass, Unit))
								).ToString();
							}
						}
					default:
						throw new NotSupportedException("pc=" + PropClass);
				}
			}
		}

		public double NumericValue(int iVal)
		{
			return Convert.ToDouble(UnitMan.ValueToUnit(GetNumVal(iVal), UnitClass, Unit));
		}

		public string DisplayValueWithUnit
		{
			get
			{
				// The & evaluates both sides, so DisplayUnit is always computed; a value text V
				// with unit text U gives "V U".
				if (DisplayUnit.Length > 0 & !(ValFormat == VAL_FORMAT.EXPRESION_TEXT))
				{
					return DisplayValue + " " + DisplayUnit;
				}
				else
				{
					return DisplayValue;
				}
			}
		}

		// ========================================================= protected ==================================

		protected string STR
		{
			get
			{
				return StrVal;
			}
			set
			{
				StrVal = value;
			}
		}

		protected double DBL
		{
			get
			{
				return NumVal;
			}
			set
			{
				NumVal = value;
			}
		}

		protected bool BOOL
		{
			get
			{
				// Any nonzero number, NaN included, reads as true; writing stores exactly 1 or 0.
				if (NumVal == 0d)
					return false;

				return true;
			}
			set
			{
				if (value)
				{
					NumVal = 1d;
				}
				else
				{
					NumVal = 0d;
				}
			}
		}

		protected DateTime DAT
		{
			get
			{
				return DateTime.FromOADate(NumVal);
			}
			set
			{
				NumVal = value.ToOADate();
			}
		}

		protected object objValue
		{
			get
			{
				VAR_TYPE vt = VarType;
				switch (vt)
				{
					case VAR_TYPE.VT_R4:
						return DBL;
					case VAR_TYPE.VT_BSTR:
						return STR;
					case VAR_TYPE.BOOLEAN:
						return BOOL;
					case VAR_TYPE.VT_DATE:
						return DAT;
					default:
						return null;
				}
			}
			set
			{
				VAR_TYPE vt;
				try
				{
					vt = VarType;
					switch (vt)
					{
						case VAR_TYPE.VT_R4:
							DBL = Convert.ToDouble(value);
							break;
						case VAR_TYPE.VT_BSTR:
							STR = Convert.ToString(value);
							break;
						case VAR_TYPE.BOOLEAN:
							BOOL = Convert.ToBoolean(value);
							break;
						case VAR_TYPE.VT_DATE:
							DAT = Convert.ToDateTime(value);
							break;
						default:
							// A type with no case resets both stored fields instead of throwing.
							StrVal = "";
							NumVal = 0;
							break;
					}
				}
				catch (InvalidCastException)
				{
					// Only InvalidCastException is rewrapped with the value and type; a
					// FormatException from Convert on unparsable text passes through.
					throw new InvalidCastException("val='" + value + "' type=" + VarType);
				}
			}
		}
		public void Clear()
		{
			NumVal = 0;
			StrVal = "";
			ValFormat = VAL_FORMAT.GENERAL;
		}
	}

}
