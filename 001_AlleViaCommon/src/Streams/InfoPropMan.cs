using System;
using System.Data;
using System.Linq;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.Common.Streams
{
	public interface IItemStream
	{
		PropItem[] PropItemArray(int iPart);
	}

	/// <summary>
	/// One characteristic of one part: its definition, its name in one language and its value. Values
	/// are kept in the base unit of the unit class (mm, degree, ...) and shown in nUnit.
	/// </summary>
	public class PropItem
	{
		public int iProp = -1;
		public int iPart;
		public Language nLangID;
		public string guidProp = Guids.EMPTY_GUID;
		public PROP_CLASS nPropClass = PROP_CLASS.SMAP;
		public UNIT_CLASS nUnitClass = UNIT_CLASS.LENTEXT;
		public UNIT nUnit = UNIT.NONE;
		public string strCustomUnit = "";
		public string strVariable = "";
		public string strLabel = "";
		public string strName = "";
		public PROP_FLAG nFlags;
		public MULTI_VAL_CLASS nMultiValClass;
		public bool bIsDefault;
		internal double[] vals = new double[2];
		internal string strVal = "";
		internal VAL_FORMAT nValFormat;

		public PropItem()
		{
		}

		public PropItem(int iProp, int iPart)
		{
			this.iProp = iProp;
			this.iPart = iPart;
		}

		public string strUnitClass
		{
			get => UnitMan.UnitClassToString(nUnitClass);
			set => nUnitClass = UnitMan.UnitClassFromString(value);
		}

		/// <summary>The unit text; setting it also sets the unit class, and a text no unit has becomes a user unit.</summary>
		public string strUnit
		{
			get => nUnitClass == UNIT_CLASS.UC_USER ? strCustomUnit : UnitMan.UnitToString(nUnitClass, nUnit);
			set
			{
				if (string.IsNullOrEmpty(value))
				{
					nUnit = UNIT.NONE;
					return;
				}
				try
				{
					UnitMan.UnitFromString(value, ref nUnitClass, ref nUnit);
				}
				catch (InvalidFractionException)
				{
					nUnitClass = UNIT_CLASS.UC_USER;
					nUnit = UNIT.USER_UNIT;
					strCustomUnit = value;
				}
			}
		}

		public VAR_TYPE nType => UnitMan.UnitClassVarType(nUnitClass);

		/// <summary>A characteristic without a variable has a fixed value.</summary>
		public bool bIsConst => strVariable.Length == 0;

		public string strFullName => strLabel.Length > 0 ? strName + " (" + strLabel + ")" : strName;

		public double numVal(int iVal) => vals[iVal];

		public void setVal(double value, int iVal = 0)
		{
			vals[iVal] = value;
			strVal = "";
		}

		/// <summary>Takes a value as the user writes it; a number in the unit shown, a text as it is.</summary>
		public void setDisplayValue(string value)
		{
			strVal = value ?? "";
			if (nType != VAR_TYPE.VT_BSTR && strVal.Length > 0)
				try
				{
					vals[0] = Convert.ToDouble(UnitMan.ValueFromStringAndUnit(strVal, nUnitClass, nUnit, ref nValFormat));
					strVal = "";
				}
				catch (Exception)
				{
				}
		}

		public string strDisplayValue() => nType == VAR_TYPE.VT_BSTR || strVal.Length > 0 ? strVal : UnitMan.ValueToString(vals[0], nUnitClass, nUnit, nValFormat);

		public string strDisplayValueWithUnit => strUnit.Length > 0 ? strDisplayValue() + " " + strUnit : strDisplayValue();

		/// <summary>True when the item has a name and a fixed value fits its unit class.</summary>
		public bool Check()
		{
			if (strName.Length == 0) return false;
			if (!bIsConst || nType == VAR_TYPE.VT_BSTR || strVal.Length == 0) return true;
			try
			{
				UnitMan.ValueFromStringAndUnit(strVal, nUnitClass, nUnit, ref nValFormat);
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		public PropItem Clone()
		{
			var p = (PropItem)MemberwiseClone();
			p.vals = (double[])vals.Clone();
			return p;
		}
	}

	/// <summary>The characteristics of a parts stream, kept in a PropertyDataSet and handed out as PropItems.</summary>
	public class InfoPropMan : IItemStream
	{
		public PropertyDataSet pds = new PropertyDataSet();

		public int nPropSum => pds.Type.Count;

		private PropertyDataSet.TypeRow T(int iProp) => pds.Type.FindByiProp(iProp) ?? throw new IndexOutOfRangeException("iProp=" + iProp);

		public string guidProp(int iProp) => T(iProp).guidProp;

		public void setGuidProp(int iProp, string guid) => T(iProp).guidProp = guid;

		public PROP_CLASS nPropClass(int iProp) => (PROP_CLASS)(int)T(iProp)["nPropClass"];

		public UNIT_CLASS nUnitClass(int iProp) => (UNIT_CLASS)T(iProp).nUnitClass;

		public string strName(Language lang, int iProp) => pds.Lang.FindByiPropiLangID(iProp, (int)lang)?.strName ?? "";

		/// <summary>Names a characteristic in one language; by default a name another characteristic has in that language throws.</summary>
		public void setName(Language lang, int iProp, string name, bool bCheckUnique = true)
		{
			if (bCheckUnique && GetIDByName(name, lang) is int other && other >= 0 && other != iProp)
				throw new ArgumentException("duplicate characteristic name '" + name + "'");
			var r = pds.Lang.FindByiPropiLangID(iProp, (int)lang);
			if (r == null) pds.Lang.AddLangRow(iProp, (int)lang, name ?? "");
			else r.strName = name ?? "";
		}

		public int GetIDByName(string name, Language lang) =>
			pds.Lang.Rows.Cast<PropertyDataSet.LangRow>().FirstOrDefault(r => r.iLangID == (int)lang && string.Equals(r.strName, name, StringComparison.OrdinalIgnoreCase))?.iProp ?? -1;

		public string GetGUIDByName(string name)
		{
			var r = pds.Lang.Rows.Cast<PropertyDataSet.LangRow>().FirstOrDefault(l => string.Equals(l.strName, name, StringComparison.OrdinalIgnoreCase));
			return r == null ? Guids.EMPTY_GUID : guidProp(r.iProp);
		}

		public int FindPropGUID(string guid) =>
			pds.Type.Rows.Cast<PropertyDataSet.TypeRow>().FirstOrDefault(r => string.Equals(r.guidProp, guid, StringComparison.OrdinalIgnoreCase))?.iProp ?? -1;

		public string strVal(int iProp, int iPart) => this[iProp, iPart].strDisplayValue();

		/// <summary>The item named in the first language the characteristic has a name in.</summary>
		public PropItem this[int iProp, int iPart]
		{
			get
			{
				var l = pds.Lang.Select("iProp = " + iProp).Cast<PropertyDataSet.LangRow>().FirstOrDefault();
				return GetItem(iProp, iPart, l == null ? default(Language) : (Language)l.iLangID);
			}
		}

		public PropItem GetItem(int iProp, int iPart, Language lang)
		{
			var t = T(iProp);
			var p = new PropItem(iProp, iPart)
			{
				nLangID = lang,
				guidProp = t.guidProp,
				nPropClass = (PROP_CLASS)(int)t["nPropClass"],
				nUnitClass = (UNIT_CLASS)t.nUnitClass,
				nUnit = (UNIT)t.nUnit,
				strCustomUnit = t.strCustomUnit,
				strVariable = t.strVariable,
				strLabel = t.strDesc,
				nFlags = (PROP_FLAG)t.nFlags,
				nMultiValClass = (MULTI_VAL_CLASS)t.nMultiValClass,
				strName = strName(lang, iProp),
				bIsDefault = pds.Part.FindByiPropiPart(iProp, iPart)?.bIsDef ?? false
			};
			for (int i = 0; i < p.vals.Length; i++)
			{
				var v = pds.Val.FindByiPropiPartiVal(iProp, iPart, i);
				if (v == null) continue;
				p.vals[i] = v.numVal;
				if (i == 0)
				{
					p.strVal = v.strVal;
					p.nValFormat = (VAL_FORMAT)v.nValFormat;
				}
			}
			return p;
		}

		/// <summary>A new characteristic at the end of the list.</summary>
		public PropItem NewItem(int iPart, Language lang)
		{
			var p = new PropItem(nPropSum, iPart) { nLangID = lang };
			NewTypeRow(p.iProp);
			return p;
		}

		public PropertyDataSet.TypeRow NewTypeRow(int iProp)
		{
			var r = (PropertyDataSet.TypeRow)pds.Type.NewRow();
			r.iProp = iProp;
			r.guidProp = Guids.EMPTY_GUID;
			pds.Type.Rows.Add(r);
			return r;
		}

		public void AddItem(ref PropItem p)
		{
			p.iProp = nPropSum;
			SetItem(p);
		}

		/// <summary>Stores the item: its definition, its name in its language and its value in its part.</summary>
		public void SetItem(PropItem p)
		{
			var t = pds.Type.FindByiProp(p.iProp) ?? NewTypeRow(p.iProp);
			t.guidProp = p.guidProp;
			t["nPropClass"] = (int)p.nPropClass;
			t.nUnitClass = (int)p.nUnitClass;
			t.nUnit = (int)p.nUnit;
			t.strCustomUnit = p.strCustomUnit;
			t.strVariable = p.strVariable;
			t.strDesc = p.strLabel;
			t.nFlags = (int)p.nFlags;
			t.nMultiValClass = (int)p.nMultiValClass;
			if (p.strName.Length > 0) setName(p.nLangID, p.iProp, p.strName, false);
			AddVal(p.iPart, p.iProp, 0, p.vals[0], p.strDisplayValue(), p.nValFormat);
			AddVal(p.iPart, p.iProp, 1, p.vals[1], "", p.nValFormat);
			pds.Part.FindByiPropiPart(p.iProp, p.iPart).bIsDef = p.bIsDefault;
		}

		/// <summary>Sets one value of a characteristic in a part; an interval keeps its second bound in iVal 1.</summary>
		public void AddVal(int iPart, int iProp, int iVal, double numVal, string strVal, VAL_FORMAT valFormat)
		{
			if (pds.Part.FindByiPropiPart(iProp, iPart) == null)
			{
				var part = pds.Part.NewRow();
				part["iProp"] = iProp;
				part["iPart"] = iPart;
				pds.Part.Rows.Add(part);
			}
			var v = pds.Val.FindByiPropiPartiVal(iProp, iPart, iVal);
			if (v == null)
			{
				v = (PropertyDataSet.ValRow)pds.Val.NewRow();
				v["iProp"] = iProp;
				v["iPart"] = iPart;
				v["iVal"] = iVal;
				pds.Val.Rows.Add(v);
			}
			v.numVal = numVal;
			v.strVal = strVal ?? "";
			v.nValFormat = (int)valFormat;
		}

		/// <summary>Removes a characteristic; those after it move up by one.</summary>
		public void RemoveItem(PropItem p)
		{
			var tables = new DataTable[] { pds.Type, pds.Lang, pds.Part, pds.Val };
			foreach (var t in tables)
				foreach (var r in t.Select("iProp = " + p.iProp)) r.Delete();
			pds.AcceptChanges();
			foreach (var t in tables)
				foreach (var r in t.Select("iProp > " + p.iProp, "iProp")) r["iProp"] = (int)r["iProp"] - 1;
			pds.AcceptChanges();
		}

		public PropItem[] PropItemArray(int iPart = 0) => Enumerable.Range(0, nPropSum).Select(i => this[i, iPart]).ToArray();

		/// <summary>True when every characteristic has a name and every stored item checks.</summary>
		public bool Check()
		{
			for (int i = 0; i < nPropSum; i++)
			{
				if (pds.Lang.Select("iProp = " + i).Cast<PropertyDataSet.LangRow>().All(l => l.strName.Length == 0)) return false;
				foreach (PropertyDataSet.PartRow r in pds.Part.Select("iProp = " + i))
					if (!this[i, (int)r["iPart"]].Check()) return false;
			}
			return true;
		}
	}
}
