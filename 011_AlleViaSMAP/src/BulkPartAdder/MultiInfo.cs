/*
 * Holds a batch of part variants as typed dataset tables: a header, language rows, variants with
 * their names, property definitions with per-language names and per-variant values, and feature
 * rows for fastener and piping data. LoadCat, LoadFileProps, LoadVars, LoadBC and LoadPiping fill
 * these tables and raise the matching changed events. The To methods turn one variant, or all
 * variants sharing a source path, into stream and property objects. Write, WriteSingle and
 * WriteMulti walk the variants, choose target folders and free file names, copy sources with
 * companion files, and call WriteVar or WriteMultiPart, reporting progress through VarStart,
 * VarIncrement and VarStop.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.GUIDS;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
	/// BC, piping, standard, CAD, characteristic and custom definitions take ids built as a
	/// PROP_CLASS value plus an offset (attribute, slot, file id or running number), while LoadCat
	/// numbers its definitions by row count instead.
	/// </summary>
	public class MultiInfo : MultiInfoSet
	{

		/// <summary>
		/// Chooses the extra feature stream WriteVar writes after the part data: PIPING writes a
		/// piping stream, FASTENER_SYSTEM a BC stream, and COMMON and FRAME_PROFILE add none.
		/// </summary>
		public enum FEATURE_TYPE
		{
			COMMON,
			PIPING,
			FASTENER_SYSTEM,
			FRAME_PROFILE
		}

		/// <summary>
		/// Content Center family row indexes, consumed in VarDef order by
		/// GetInventorPartFromContentCenter for each variant that has no output path yet;
		/// m_mapIndex is the cursor and Write resets it to 0.
		/// </summary>
		public List<int> m_ContentFamilyIndexes;
		public global::Inventor.ContentFamily m_ContentFamily;
		private int m_mapIndex;

		private FEATURE_TYPE m_FeatureType;
		/// <summary>
		/// Key of the FeatProps row under class BC that holds the fastener class name written by
		/// LoadBC and read by BCClass.
		/// </summary>
		protected static int BC_TYPE_FPID;
		/// <summary>
		/// Key of the FeatProps row under class PIPING that holds the pair count written by
		/// LoadPiping and read by PipingCSPairs.
		/// </summary>
		protected static int PIP_CS_FPID;

		/// <summary>
		/// Category version as loaded by LoadCat, kept apart from the header's partVersion, which
		/// PartVersion can overwrite.
		/// </summary>
		public string OriginalPartVersion;
		/// <summary>
		/// GUIDs of the category's characteristics as loaded; filled by LoadCat or lazily by
		/// GetOriginalChars and then reused.
		/// </summary>
		private StringCollection originalCatCharGuids;
		private bool cadOpened;

		/// <summary>
		/// LangDef must hold one row per supported language before any load, since the Load methods
		/// look rows up with LangDef.FindByidLang.
		/// </summary>
		public MultiInfo() : base()
		{
			LoadLangs();
		}

		/// <summary>
		/// IgnoreSchema reads data into the existing typed tables and skips any inline schema in
		/// the file.
		/// </summary>
		public void ReadXML(string xmlFile)
		{
			ReadXml(xmlFile, System.Data.XmlReadMode.IgnoreSchema);
		}

		/// <summary>
		/// Creates a default header row (version "1.0", current time, empty texts) on first access,
		/// so every header property always has row 0 to read and write.
		/// </summary>
		internal HeaderRow rowHeader
		{
			get
			{
				if (Header.Rows.Count == 0)
				{
					Header.AddHeaderRow("1.0", DateTime.Now.ToString(), "", "", "", "", "", false);
				}
				return Header[0];
			}
		}

		public string PartVersion
		{
			get { return rowHeader.partVersion; }
			set { rowHeader.partVersion = value; }
		}

		public DateTime PartDate
		{
			get
			{
				// An empty stored date reads as the current time; any other text goes through
				// DateTime.Parse, so text that does not parse throws here.
				if (Strings.Len(rowHeader.partDate) == 0)
				{
					return DateTime.Now;
				} else
				{
					return DateTime.Parse(rowHeader.partDate);
				}
			}
			set { rowHeader.partDate = value.ToString(); }
		}

		public string CatGUID
		{
			get { return rowHeader.guidCat; }
		}

		public CATALOG_ID Catalog
		{
			// Enum.Parse accepts both a member name and the numeric string LoadCat writes; text
			// that fails to parse reads as the enum's default.
			get
			{
				try
				{
					return (CATALOG_ID) Enum.Parse(typeof(CATALOG_ID), rowHeader.strCatalog);
				}
				catch (Exception)
				{
					return default(CATALOG_ID);
				}
			}
			set { rowHeader.strCatalog = value.ToString(); }
		}

		public NORM_ID Norm
		{
			// Unparseable norm text falls back to the enum default instead of throwing.
			get
			{
				try
				{

					return General.NormFromString(rowHeader.strNorm);
				}
				catch (Exception)
				{
					return default(NORM_ID);
				}
			}
			set { rowHeader.strNorm = value.ToString(); }
		}

		public string VNC
		{
			get { return rowHeader.strVNC; }
			set { rowHeader.strVNC = value; }
		}

		public string PreviewCode
		{
			get { return rowHeader.strPreviewCode; }
			set { rowHeader.strPreviewCode = value; }
		}

		public FEATURE_TYPE FeatureType
		{
			get { return m_FeatureType; }
			set { m_FeatureType = value; }
		}


		public int LangCount
		{
			get { return LangDef.Rows.Count; }
		}

		/// <summary>
		/// Order follows LangDef rows; Langs[0] is the language used for error messages and
		/// custom-name matching elsewhere in this class.
		/// </summary>
		public Language[] Langs
		{
			get
			{
				var l = new Language[LangCount];
				for (var i = 0; i <= LangCount - 1; i++)
				{
					l[i] = (Language) LangDef[i].idLang;
				}
				return l;
			}
		}

		/// <summary>
		/// Counts rows through a filtered DataView, disposed before returning; true when at least
		/// one row has the id.
		/// </summary>
		public bool HasLang(Language id_lang)
		{
			var dw = new DataView(LangDef);
			dw.RowFilter = "idLang=" + ((int) id_lang).ToString();
			var p = Convert.ToBoolean(dw.Count > 0);
			dw.Dispose();
			return p;
		}

		public void ClearLangs()
		{
			// Deletes run from the last index down so removing a row does not shift the rows still
			// to be visited.
			for (var i = LangDef.Count - 1; i >= 0; i += -1)
			{
				LangDef[i].Delete();
			}
		}

		/// <summary>
		/// Rebuilds LangDef with one row per supported language and empty text columns.
		/// </summary>
		public void LoadLangs()
		{
			ClearLangs();
			foreach (Language l in Settings.SupportedLanguages)
			{
				LangDef.AddLangDefRow((int) l, "", "", "");
			}
		}

		public int VarCount
		{
			get { return VarDef.Rows.Count; }
		}

		public bool HasVar(int id_var)
		{
			var dw = new DataView(VarDef);
			dw.RowFilter = "idVar=" + id_var.ToString();
			var p = Convert.ToBoolean(dw.Count > 0);
			dw.Dispose();
			return p;
		}

		public void ClearVars()
		{
			for (var i = VarDef.Count - 1; i >= 0; i += -1)
			{
				VarDef[i].Delete();
			}
		}

		/// <summary>
		/// Looks a variant up by its escaped source path and returns its idVar, or -1 when no row
		/// matches; with several matches the first row of the view wins.
		/// </summary>
		protected int FindVar(string fn)
		{
			fn = AlleVia.SMAP.Base.GeneralBase.Escape(fn);
			var dw = new DataView(VarDef);
			dw.RowFilter = "strPath='" + fn + "'";
			if (dw.Count == 0)
			{
				return -1;
			}
			else
			{
				var r = ((VarDefRow) (dw[0].Row)).idVar;
				dw.Dispose();
				return r;
			}
		}

		/// <summary>
		/// Variant i gets idVar i and priority "1"; each supported language gets a VarNames row
		/// with the item name and, as file name, that name plus the extension of the collection's
		/// Path.
		/// </summary>
		public void LoadVars(dynamic configurationInfo)
		{
			ClearVars();
			var i = 0;
			while (i <= configurationInfo.Count - 1)
			{
				VarDefRow vd = VarDef.AddVarDefRow(i, "1", "", configurationInfo.Path, configurationInfo[i].Name, "");
				string fn = configurationInfo[i].Name;
				string n = fn + "." + FileServer.GetExtensionName(configurationInfo.Path);
				foreach (Language l in Settings.SupportedLanguages)
				{
					var vn = VarNames.FindByidVaridLang(vd.idVar, (int) l);
					if (vn == null)
					{
						vn = VarNames.AddVarNamesRow(vd, LangDef.FindByidLang((int) l), "", "", "");
					}
					vn.strFile = n;
					vn.strName = fn;
				}

				// File properties are read only when the file exists; any failure is ignored so
				// the remaining variants still load.
				try
				{
					if (FileServer.FileExists(configurationInfo.Path))
					{
						ReadFileProps(vd.idVar);
					}
				}
				catch (Exception ex)
				{
				}

				i += 1;
			}

			// VarsChanged is raised once after the whole list is built, not per row.
			OnVarsChanged();
		}

		/// <summary>
		/// Same as the overload above but each item carries its own Path; with ContentCenter
		/// mapping the file name keeps no extension, because GetInventorPartFromContentCenter
		/// appends the real one at write time.
		/// </summary>
		public void LoadVars(dynamic configurationInfo, InputMappingType map)
		{
			ClearVars();
			var i = 0;
			while (i <= configurationInfo.Count - 1)
			{
				VarDefRow vd = VarDef.AddVarDefRow(i, "1", "", configurationInfo[i].Path, configurationInfo[i].Name, "");
				string n = null;
				string fn = null;
				if (map == InputMappingType.ContentCenter)
				{
					fn = configurationInfo[i].Name;
					n = fn;
				} else
				{
					fn = configurationInfo[i].Name;
					n = fn + "." + FileServer.GetExtensionName(configurationInfo[i].Path);
				}

				foreach (Language l in Settings.SupportedLanguages)
				{
					var vn = VarNames.FindByidVaridLang(vd.idVar, (int) l);
					if (vn == null)
					{
						vn = VarNames.AddVarNamesRow(vd, LangDef.FindByidLang((int) l), "", "", "");
					}
					vn.strFile = n;
					vn.strName = fn;
				}

				try
				{
					if (FileServer.FileExists(configurationInfo[i].Path))
					{
						ReadFileProps(vd.idVar);
					}
				}
				catch (Exception ex)
				{
				}

				i += 1;
			}

			OnVarsChanged();
		}

		/// <summary>
		/// One variant per path with idVar equal to its index: a path ending in Bolt.ipt gives file
		/// name Bolt.ipt and name Bolt, and an empty path still gets a VarDef row but no names and
		/// no file properties.
		/// </summary>
		public void LoadVars(string[] paths)
		{
			ClearVars();
			for (var i = 0; i <= paths.Length - 1; i++)
			{
				var vd = VarDef.AddVarDefRow(i, "1", "", paths[i], "", "");
				if (Strings.Len(paths[i]) > 0)
				{
					var n = FileServer.GetFileName(paths[i]);
					var fn = FileServer.GetFileNameWithoutExtension(n);
					foreach (Language l in Settings.SupportedLanguages)
					{
						var vn = VarNames.FindByidVaridLang(vd.idVar, (int) l);
						if (vn == null)
						{
							vn = VarNames.AddVarNamesRow(vd, LangDef.FindByidLang((int) l), "", "", "");
						}
						vn.strFile = n;
						vn.strName = fn;
					}

					try
					{
						if (FileServer.FileExists(paths[i]))
						{
							ReadFileProps(vd.idVar);
						}
					}
					catch (Exception x)
					{
					}
				}
			}

			OnVarsChanged();
		}

		/// <summary>
		/// VarsChanged is raised even when no row has the id.
		/// </summary>
		public void RemoveVar(int idVar)
		{
			var vd = VarDef.FindByidVar(idVar);
			if (vd != null)
			{
				vd.Delete();
			}
			OnVarsChanged();
		}

		/// <summary>
		/// HeaderChanged is raised by LoadCat after the header row is rebuilt.
		/// </summary>
		public delegate void HeaderChangedEventHandler();

		public event HeaderChangedEventHandler HeaderChanged;

		protected virtual void OnHeaderChanged()
		{
			HeaderChanged?.Invoke();
		}

		/// <summary>
		/// CategoryChanged is raised by LoadCat after the per-language catalog name and
		/// specification are set.
		/// </summary>
		public delegate void CategoryChangedEventHandler();

		public event CategoryChangedEventHandler CategoryChanged;

		protected virtual void OnCategoryChanged()
		{
			CategoryChanged?.Invoke();
		}

		public delegate void PropsChangedEventHandler();

		public event PropsChangedEventHandler PropsChanged;

		protected virtual void OnPropsChanged()
		{
			PropsChanged?.Invoke();
		}

		public delegate void VarsChangedEventHandler();

		public event VarsChangedEventHandler VarsChanged;

		internal virtual void OnVarsChanged()
		{
			VarsChanged?.Invoke();
		}

		/// <summary>
		/// Removes every PropDef row of class pc and every FeatProps row of that class, each view
		/// walked backwards, then raises PropsChanged once.
		/// </summary>
		public void ClearProps(PROP_CLASS pc)
		{
			var dw = new DataView(PropDef);
			dw.RowFilter = "nPropClass = " + ((int) pc).ToString();
			for (var i = dw.Count - 1; i >= 0; i += -1)
			{
				dw[i].Row.Delete();
			}

			dw.Dispose();
			dw = new DataView(FeatProps);
			dw.RowFilter = "idPropClass = " + ((int) pc).ToString();
			for (var i = dw.Count - 1; i >= 0; i += -1)
			{
				dw[i].Row.Delete();
			}

			dw.Dispose();
			OnPropsChanged();
		}

		/// <summary>
		/// The new id equals the PropDef row count at the time of the call.
		/// </summary>
		private int GetNewPropID()
		{
			return PropDef.Rows.Count;
		}

		public void DeleteProp(int id)
		{
			PropDef.FindByidProp(id).Delete();
			OnPropsChanged();
		}

		/// <summary>
		/// Only STANDARD, CAD and CUSTOM definitions are optional; a definition of any other class
		/// counts as mandatory.
		/// </summary>
		public bool IsMandatoryProp(int id)
		{
			var c = (PROP_CLASS) (short) PropDef.FindByidProp(id).nPropClass;
			if (c == PROP_CLASS.STANDARD || c == PROP_CLASS.CAD || c == PROP_CLASS.CUSTOM)
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Maps the stored name back to the enum by its position in Enum.GetNames; with no stored
		/// row the default class is returned, and a name not among the enum names makes IndexOf
		/// return -1 and GetValue throw.
		/// </summary>
		public BCStream.BC_CLASS BCClass
		{
			get
			{
				var fp = FeatProps.FindByidPropClassidFeatProp((int) PROP_CLASS.BC, BC_TYPE_FPID);
				if (fp == null)
				{
					return default(BCStream.BC_CLASS);
				} else
				{
					return (BCStream.BC_CLASS) Enum.GetValues(typeof(BCStream.BC_CLASS)).GetValue(Array.IndexOf(Enum.GetNames(typeof(BCStream.BC_CLASS)), fp.strVal));
				}
			}
		}

		/// <summary>
		/// Replaces all BC definitions with one per attribute of the class, each with id BC plus
		/// the attribute value and that attribute's default unit, named the same in every supported
		/// language.
		/// </summary>
		public void LoadBC(BCStream.BC_CLASS bct)
		{
			ClearProps(PROP_CLASS.BC);
			FeatProps.AddFeatPropsRow((int) PROP_CLASS.BC, BC_TYPE_FPID, bct.ToString());
			foreach (BCStream.BC_ATTR ba in BCStream.ClassAttrs(bct))
			{
				var p = new BCStream.BCItem(ba, 0);
				var pp = PropDef.AddPropDefRow((int) PROP_CLASS.BC + (int) ba, (int) PROP_CLASS.BC, p.strUnitClass, p.strUnit, "", "", "", "", 0, false, 0, false);
				foreach (Language l in Settings.SupportedLanguages)
				{
					PropNames.AddPropNamesRow(pp, LangDef.FindByidLang((int) l), BCStream.AttrToString(ba));
				}
			}

			OnPropsChanged();
		}

		/// <summary>
		/// Fills the stream in the attribute order of the stored class; a definition's own unit
		/// overrides the default only when non-empty.
		/// </summary>
		public BCStream ToBC(int idVar)
		{
			var bc = new BCStream();
			foreach (BCStream.BC_ATTR ba in BCStream.ClassAttrs(BCClass))
			{
				var pd = PropDef.FindByidProp((int) PROP_CLASS.BC + (int) ba);
				var p = new BCStream.BCItem(ba, 0);
				if (Strings.Len(pd.strUnit) > 0)
				{
					p.strUnit = pd.strUnit;
				}

				var pv = PropVals.FindByidPropidVar(pd.idProp, idVar);
				// A missing or empty value aborts the whole conversion with EmptyValueException
				// naming the property in the first language.
				if (pv == null || Strings.Len(pv.strVal) == 0)
				{
					throw new EmptyValueException(PropNames.FindByidPropidLang(pd.idProp, (int) Langs[0]).strName);
				} else
				{
					p.setDisplayValue(pv.strVal);
				}

				bc.SetItem(p);
			}

			return bc;
		}

		/// <summary>
		/// Reads the pair count stored by LoadPiping, so LoadPiping must run first; the FeatProps
		/// lookup has no row otherwise.
		/// </summary>
		public int PipingCSPairs
		{
			get { return Convert.ToInt32(FeatProps.FindByidPropClassidFeatProp((int) PROP_CLASS.PIPING, PIP_CS_FPID).strVal); }
		}

		public void LoadPiping(int cspairs)
		{
			ClearProps(PROP_CLASS.PIPING);
			FeatProps.AddFeatPropsRow((int) PROP_CLASS.PIPING, PIP_CS_FPID, cspairs.ToString());
			// Each pair gives two slots and each slot six attributes, id PIPING + slot*10 +
			// attribute. Example: cspairs 2 gives slots 0 to 3 and 24 definitions from PIPING+0 to
			// PIPING+35, with ids such as PIPING+6 to PIPING+9 left unused.
			for (var c = 0; c <= cspairs * 2 - 1; c++)
			{
				for (var a = 0; a <= 5; a++)
				{
					var p = new PipingStream.DefaultPipingItem(c, a, 0);
					var pp = PropDef.AddPropDefRow((int) PROP_CLASS.PIPING + c * 10 + a, (int) PROP_CLASS.PIPING, p.strUnitClass, p.strUnit, "", "", "", "", 0, false, 0, false);
					foreach (Language l in Settings.SupportedLanguages)
					{
						PropNames.AddPropNamesRow(pp, LangDef.FindByidLang((int) l), PipingStream.DefaultCSName(c) + "." + PipingStream.DefaultAttrName(a));
					}
				}
			}

			OnPropsChanged();
		}

		/// <summary>
		/// Reverses LoadPiping's id scheme over cspairs*2 slots; unlike ToBC the definition's unit
		/// is always copied, even when empty, and any missing or empty value throws
		/// EmptyValueException.
		/// </summary>
		public PipingStream ToPiping(int idVar)
		{
			var cspairs = PipingCSPairs;
			var ic = cspairs * 2;
			var pp = new PipingStream(ic);
			for (var c = 0; c <= ic - 1; c++)
			{
				for (var a = 0; a <= 5; a++)
				{
					var pd = PropDef.FindByidProp((int) PROP_CLASS.PIPING + c * 10 + a);
					var p = new PipingStream.DefaultPipingItem(c, a, 0);
					var pv = PropVals.FindByidPropidVar(pd.idProp, idVar);
					if (pv == null || Strings.Len(pv.strVal) == 0)
					{
						throw new EmptyValueException(PropNames.FindByidPropidLang(pd.idProp, (int) Langs[0]).strName);
					} else
					{
						p.strUnit = pd.strUnit;
						p.setDisplayValue(pv.strVal);
					}

					pp.SetItem(p);
				}
			}

			return pp;
		}

		/// <summary>
		/// Maps a lone "#" to the empty string; every other text passes through unchanged.
		/// </summary>
		private string NoHash(string s)
		{
			if (s == "#")
			{
				return "";
			} else
			{
				return s;
			}
		}

		/// <summary>
		/// Rebuilds the header from the category's version, catalog number, norm, GUID, navigation
		/// and DXF codes, then copies its branch and specification per language by switching
		/// cat.Lang, restoring the UI language afterwards.
		/// </summary>
		public void LoadCat(Document.Category cat)
		{
			OriginalPartVersion = cat.GUIDVer.Version.ToString();
			Header.Clear();
			Header.AddHeaderRow(cat.GUIDVer.Version.ToString(), DateTime.Now.ToShortDateString(), ((int) cat.Catalog).ToString(), General.NormToString((NORM_ID) (int) cat.Norma), cat.GUIDVer.GUID, NoHash(cat.Navigation), NoHash(cat.DXFcode), false);
			OnHeaderChanged();
			cat.GetML();
			foreach (Language l in Settings.SupportedLanguages)
			{
				cat.Lang = l;
				var ld = LangDef.FindByidLang((int) l);
				ld.strCatName = cat.Branch;
				ld.strCatSpec = cat.Specification;
			}

			cat.Lang = LocalLRS.Lang;
			OnCategoryChanged();
			// All characteristic classes are cleared before the category's properties are added,
			// so none from a previously loaded category remain.
			ClearProps(PROP_CLASS.SMAP);
			ClearProps(PROP_CLASS.SMAPINT);
			ClearProps(PROP_CLASS.SMAPVAR);
			ClearProps(PROP_CLASS.VARIABLE);
			var pidl = DBCache.CatProp.FindByID_CAT(cat.ID);
			originalCatCharGuids = new StringCollection();
			// Each category property becomes a definition of its own SMAP class with unit,
			// variable and flags copied; its GUID is remembered for GetOriginalChars and its name
			// is stored per language by switching p.Lang.
			for (var i = 0; i <= pidl.Count - 1; i++)
			{
				var p = (I_SMAPProperty) DBCache.CatProp[cat.ID, (int)pidl[i]];
				originalCatCharGuids.Add(p.GUIDProp);
				Base.DB.DBProp.AddPropLangNames(p);
				var pd = PropDef.AddPropDefRow(GetNewPropID(), (int) p.SmapType, UnitMan.UnitClassToString(p.UnitClass), UnitMan.UnitToString(p.UnitClass, p.Unit), p.Variable, "", p.GUIDProp, "", (int) p.Flags, true, 0, false);
				if (pd.strVariable == "#")
				{
					pd.strVariable = "";
				}

				foreach (Language l in Settings.SupportedLanguages)
				{
					p.Lang = l;
					PropNames.AddPropNamesRow(pd, LangDef.FindByidLang((int) l), p.Name);
				}

				p.Lang = LocalLRS.Lang;
			}

			OnPropsChanged();
		}

		/// <summary>
		/// Returns the cached GUID list if there is one; otherwise builds it from the category
		/// cache for id_cat, or returns null when id_cat is negative. Once filled, later calls
		/// return the same collection whatever id_cat is passed.
		/// </summary>
		public StringCollection GetOriginalChars(int id_cat = -1)
		{
			if (originalCatCharGuids != null)
			{
				return originalCatCharGuids;
			} else
			{
				if (id_cat < 0)
				{
					return null;
				}

				var pidl = DBCache.CatProp.FindByID_CAT(id_cat);
				originalCatCharGuids = new StringCollection();
				for (var i = 0; i <= pidl.Count - 1; i++)
				{
					var p = (I_SMAPProperty) DBCache.CatProp[id_cat, (int)pidl[i]];
					originalCatCharGuids.Add(p.GUIDProp);
				}

				return originalCatCharGuids;
			}
		}

		/// <summary>
		/// New id is one above the highest id among definitions of classes SMAP through VARIABLE,
		/// or PROP_CLASS.SMAP when none exist. Example: highest SMAP+4 gives SMAP+5, auto-named
		/// with the localized characteristic word and number 6.
		/// </summary>
		public PropDefRow AddChar(string strUnitClass, string strUnit, string strVariable, bool bAutoNames = false)
		{
			var dw = new DataView(PropDef);
			dw.RowFilter = "nPropClass >= " + ((int) PROP_CLASS.SMAP).ToString() + " AND nPropClass <= " + ((int) PROP_CLASS.VARIABLE).ToString();
			dw.Sort = "idProp DESC";
			var i = (int) PROP_CLASS.SMAP;
			if (dw.Count > 0)
			{
				i = ((PropDefRow) (dw[0].Row)).idProp + 1;
			}

			dw.Dispose();
			var pd = PropDef.AddPropDefRow(i, (int) PROP_CLASS.SMAP, strUnitClass, strUnit, strVariable, "", "", "", 0, false, 0, false);
			if (bAutoNames)
			{
				foreach (Language l in Langs)
				{
					PropNames.AddPropNamesRow(pd, LangDef.FindByidLang((int) l), LocalLRS.GetMulStr("strCharacteristic", l) + " " + (pd.idProp - (int) PROP_CLASS.SMAP + 1).ToString());
				}
			}

			OnPropsChanged();
			return pd;
		}

		/// <summary>
		/// Copies class, GUID and names from p onto an existing definition; an unknown id does
		/// nothing. A change of unit class resets the unit to NONE of the new class, since the old
		/// unit belongs to the old class.
		/// </summary>
		public void SetProp(int idProp, I_Property p)
		{
			var pd = PropDef.FindByidProp(idProp);
			if (pd == null)
			{
				return;
			}

			pd.nPropClass = (int) p.SmapType;
			pd.guidProp = p.GUIDProp;
			var clsStr = UnitMan.UnitClassToString(p.UnitClass);
			if (clsStr != pd.strUnitClass)
			{
				pd.strUnitClass = clsStr;
				pd.strUnit = UnitMan.UnitToString(p.UnitClass, UNIT.NONE);
			}

			// SMAP and SMAPINT characteristics carry no variable, while an SMAPVAR with an empty
			// variable gets "?".
			switch (p.SmapType)
			{
				case PROP_CLASS.SMAP:
					{
						pd.strVariable = "";
						break;
					}

				case PROP_CLASS.SMAPVAR:
					{
						if (pd.strVariable.Length == 0)
						{
							pd.strVariable = "?";
						}

						break;
					}

				case PROP_CLASS.SMAPINT:
					{
						pd.strVariable = "";
						break;
					}
			}

			// Names are set for every language in LangDef, creating missing name rows; each name
			// is read from p after switching p.Lang.
			foreach (Language l in Langs)
			{
				p.Lang = l;
				var pn = PropNames.FindByidPropidLang(idProp, (int) l);
				if (pn == null)
				{
					pn = PropNames.AddPropNamesRow(PropDef.FindByidProp(idProp), LangDef.FindByidLang((int) l), "");
				}
				pn.strName = p.Name;
			}
			OnPropsChanged();
		}

		/// <summary>
		/// Returns a new view of current rows in classes SMAP through VARIABLE on each call; the
		/// caller owns it.
		/// </summary>
		public DataView PropDefChars
		{
			get { return new DataView(PropDef, "nPropClass >= " + ((int) PROP_CLASS.SMAP).ToString() + " AND nPropClass <= " + ((int) PROP_CLASS.VARIABLE).ToString(), null, DataViewRowState.CurrentRows); }
		}

		/// <summary>
		/// Builds a single-part stream for one variant: header fields, catalog texts per language,
		/// the variant's names as part 0, its priority, and every SMAP, SMAPINT and SMAPVAR
		/// characteristic with its value and localized names.
		/// </summary>
		public SMAPInfo ToSingleStream(int idVar)
		{
			var si = new SMAPInfo();
			si.nStreamType = STREAM_TYPE.SINGLE_STREAM;
			si.ss.SH.strPartVersion = PartVersion;
			si.ss.SH.nNormID = Norm;
			si.ss.SH.dtPartDate = PartDate;
			si.ss.SH.strVisNavCat = VNC;
			si.ss.SH.nCatalogID = Catalog;
			si.ss.SH.guidCat = CatGUID;
			si.ss.SH.strPreviewCode = PreviewCode;
			foreach (LangDefRow ld in LangDef)
			{
				si.ids.LangInfo.AddLangInfoRow(ld.idLang, ld.strCatName, ld.strCatSpec);
				var vn = VarNames.FindByidVaridLang(idVar, ld.idLang);
				if (vn != null)
				{
					si.ids.PartLangInfo.AddPartLangInfoRow(0, ld.idLang, vn.strName, vn.strFile, vn.strFolder);
				}
			}

			var vd = VarDef.FindByidVar(idVar);
			// strPriority is stored as text and must hold an integer here, or Convert.ToInt32
			// throws.
			si.ids.PartInfo.AddPartInfoRow(0, Convert.ToInt32(vd.strPriority), vd.guidPart);
			var dw = new DataView(PropDef);
			dw.RowFilter = "nPropClass = " + ((int) PROP_CLASS.SMAP).ToString() + " OR nPropClass = " + ((int) PROP_CLASS.SMAPINT).ToString() + " OR nPropClass = " + ((int) PROP_CLASS.SMAPVAR).ToString();
			foreach (object w in dw)
			{
				var pd = (PropDefRow) (((DataRowView) w).Row);
				var p = new PropItem();
				p.strVariable = pd.strVariable;
				p.strUnitClass = pd.strUnitClass;
				if (Strings.Len(pd.strUnit) > 0)
				{
					p.strUnit = pd.strUnit;
				} else
				{
					p.nUnit = UNIT.NONE;
				}

				p.strLabel = pd.strLabel;
				p.nFlags = (PROP_FLAG) pd.nFlags;
				// Only a missing value row aborts with EmptyCharValueException; an empty value
				// string is passed on, unlike in ToBC and ToPiping.
				var pv = PropVals.FindByidPropidVar(pd.idProp, idVar);
				if (pv == null)
				{
					throw new EmptyCharValueException(PropNames.FindByidPropidLang(pd.idProp, (int) Langs[0]).strName, pd.idProp);
				}

				p.setDisplayValue(pv.strVal);
				si.pm.AddItem(ref p);
				foreach (LangDefRow l in LangDef)
				{
					var pnl = PropNames.FindByidPropidLang(pd.idProp, l.idLang);
					if (pnl != null)
					{
						si.pm.pds.Lang.AddLangRow(p.iProp, l.idLang, pnl.strName);
					}
				}
			}

			dw.Dispose();
			return si;
		}

		/// <summary>
		/// Variant j among those whose strPath equals strSourcePath becomes part j; null is
		/// returned when no variant matches.
		/// </summary>
		public SMAPInfo ToMultiStream(string strSourcePath)
		{
			var si = new SMAPInfo(STREAM_TYPE.MULTI);
			si.gs = new GenStream();
			si.ms.SH.strPartVersion = PartVersion;
			si.ms.SH.nNormID = Norm;
			si.ms.SH.dtPartDate = PartDate;
			si.ms.SH.strVisNavCat = VNC;
			si.ms.SH.nCatalogID = Catalog;
			si.ms.SH.guidCat = CatGUID;
			si.ms.SH.strPreviewCode = PreviewCode;
			foreach (LangDefRow ld in LangDef)
			{
				si.ids.LangInfo.AddLangInfoRow(ld.idLang, ld.strCatName, ld.strCatSpec);
			}

			var dws = VarDef.Select("strPath = '" + AlleVia.SMAP.Base.GeneralBase.Escape(strSourcePath) + "'");
			if (dws.Length == 0)
			{
				return null;
			}

			for (var j = 0; j <= dws.Length - 1; j++)
			{
                var vd = (VarDefRow) (dws[j]);
				foreach (LangDefRow ld in LangDef)
				{
					var vn = VarNames.FindByidVaridLang(vd.idVar, ld.idLang);
					if (vn != null)
					{
						si.ids.PartLangInfo.AddPartLangInfoRow(j, ld.idLang, vn.strName, vn.strFile, vn.strFolder);
					}
				}

				si.ids.PartInfo.AddPartInfoRow(j, Convert.ToInt32(vd.strPriority), vd.guidPart);
				// Sorting by idProp gives each characteristic the same index i in every part. This
				// changes PropDef.DefaultView, and the filter and sort stay in place after the
				// method returns.
				PropDef.DefaultView.RowFilter = "nPropClass = " + ((int) PROP_CLASS.SMAP).ToString() + " OR nPropClass = " + ((int) PROP_CLASS.SMAPINT).ToString() + " OR nPropClass = " + ((int) PROP_CLASS.SMAPVAR).ToString();
				PropDef.DefaultView.Sort = "idProp";
				for (var i = 0; i <= PropDef.DefaultView.Count - 1; i++)
				{
                    var pr = (PropDefRow) (PropDef.DefaultView[i].Row);
                    var p = new PropItem(i, j);
					p.strVariable = pr.strVariable;
					p.strUnitClass = pr.strUnitClass;
					if (Strings.Len(pr.strUnit) > 0)
					{
						p.strUnit = pr.strUnit;
					}
					else
					{
						p.nUnit = UNIT.NONE;
					}

					p.strLabel = pr.strLabel;
					p.nFlags = (PROP_FLAG) pr.nFlags;
                    var pv = PropVals.FindByidPropidVar(pr.idProp, vd.idVar);
					if (pv == null)
					{
						throw new EmptyCharValueException(PropNames.FindByidPropidLang(pr.idProp, (int) Langs[0]).strName, pr.idProp);
					}

					p.setDisplayValue(pv.strVal);
					si.pm.SetItem(p);
					// Localized names are shared by all parts, so they are added only while
					// handling part 0.
					if (j == 0)
					{
						foreach (LangDefRow l in LangDef)
						{
							var pnl = PropNames.FindByidPropidLang(pr.idProp, l.idLang);
							if (pnl != null)
							{
								si.pm.pds.Lang.AddLangRow(p.iProp, l.idLang, pnl.strName);
							}
						}
					}
				}

                // Each part's file properties go into the generic stream at index j; the material
                // flag is not used here.
                var ps = ToFileProps(vd.idVar, false, out var h);
				si.gs.SetPropsFrom(ps, j);
			}

			return si;
		}

		/// <summary>
		/// Recreates standard and CAD file-property definitions as text properties with ids
		/// STANDARD plus file id and CAD plus CAD id, the ids ToFileProps and ReadFileProps look
		/// up.
		/// </summary>
		public void LoadFileProps()
		{
			ClearProps(PROP_CLASS.STANDARD);
			foreach (FILE_ID sp in PropMan.StdProps())
			{
				var pd = PropDef.AddPropDefRow((int) PROP_CLASS.STANDARD + (int) sp, (int) PROP_CLASS.STANDARD, UnitMan.UnitClassToString(UNIT_CLASS.LENTEXT), "", "", "", "", "", 0, false, 0, false);
				foreach (Language l in Settings.SupportedLanguages)
				{
					PropNames.AddPropNamesRow(pd, LangDef.FindByidLang((int) l), PropMan.StdName(sp, l));
				}
			}

			ClearProps(PROP_CLASS.CAD);
			foreach (CAD_ID sp in PropMan.CadProps)
			{
				var pd = PropDef.AddPropDefRow((int) PROP_CLASS.CAD + (int) sp, (int) PROP_CLASS.CAD, UnitMan.UnitClassToString(UNIT_CLASS.LENTEXT), "", "", "", "", "", 0, false, 0, false);
				foreach (Language l in Settings.SupportedLanguages)
				{
					PropNames.AddPropNamesRow(pd, LangDef.FindByidLang((int) l), PropMan.CadName(sp, l));
				}
			}

			OnPropsChanged();
		}

		/// <summary>
		/// Next custom id is one above the highest custom id, starting at PROP_CLASS.CUSTOM. Auto
		/// names use the default-language custom label in every language, so the definition with id
		/// CUSTOM+2 gets that label plus " 3".
		/// </summary>
		public PropDefRow AddCustom(bool bAutoNames)
		{
			var dw = new DataView(PropDef);
			dw.RowFilter = "nPropClass = " + ((int) PROP_CLASS.CUSTOM).ToString();
			dw.Sort = "idProp DESC";
			var i = (int) PROP_CLASS.CUSTOM;
			if (dw.Count > 0)
			{
				i = ((PropDefRow) (dw[0].Row)).idProp + 1;
			}

			dw.Dispose();
			var pd = PropDef.AddPropDefRow(i, (int) PROP_CLASS.CUSTOM, UnitMan.UnitClassToString(UNIT_CLASS.LENTEXT), "", "", "", "", "", 0, false, 0, false);
			if (bAutoNames)
			{
				foreach (Language l in Langs)
				{
					PropNames.AddPropNamesRow(pd, LangDef.FindByidLang((int) l), LocalLRS.GetStr("strCustom", null, Language.Default) + " " + (pd.idProp - (int) PROP_CLASS.CUSTOM + 1).ToString());
				}
			}

			OnPropsChanged();
			return pd;
		}

		/// <summary>
		/// Adds a custom definition named only in language l; other languages get no name row.
		/// </summary>
		public void AddCustom(string name, Language l)
		{
			var p = AddCustom(false);
			PropNames.AddPropNamesRow(p, LangDef.FindByidLang((int) l), name);
			OnPropsChanged();
		}

		/// <summary>
		/// Starts from all properties read from the variant's CAD file and overlays the stored
		/// standard, CAD and custom values on them.
		/// </summary>
		public PropMan ToFileProps(int idVar, bool createVersionProp, out bool hasMaterial)
		{
			hasMaterial = false;
            var p = new PropMan();
            CadServer.CADMan.ReadAllProps((I_PropMan)p, VarDef.FindByidVar(idVar).strPath, true, true);
            foreach (FILE_ID sp in PropMan.StdProps())
			{
                var pv = PropVals.FindByidPropidVar((int) PROP_CLASS.STANDARD + (int) sp, idVar);
				if (pv != null)
				{
					p.NewStd(sp, pv.strVal);
				}
			}

			foreach (CAD_ID sp in PropMan.CadProps)
			{
                // On the managed platform every CAD property except material is first set empty,
                // so only stored values end up filled.
                if (Settings.ManagedPlatform && sp != CAD_ID.MATERIAL)
                {
                    p.NewCad(sp, "");
                }

                var pv = PropVals.FindByidPropidVar((int) PROP_CLASS.CAD + (int) sp, idVar);
				if (pv != null)
				{
					p.NewCad(sp, pv.strVal);
					// hasMaterial becomes true when the CAD material, or a custom property named
					// exactly "Material" in the UI language, has non-blank text.
					if (!hasMaterial && sp == CAD_ID.MATERIAL && !string.IsNullOrWhiteSpace(pv.strVal))
					{
						hasMaterial = true;
					}
				}
			}

			// The version custom property is created empty; a failure there is ignored.
			if (createVersionProp)
			{
				try
				{
                    p.NewCustom(LocalLRS.GetStr("strVersion"), "");
				}
				catch (Exception ex)
				{
				}
			}

			if (Settings.ManagedPlatform)
			{
				try
				{
					foreach (string cp in ManagedFileMan.MANAGED_CUSTOM_PROPS)
					{
                        p.NewCustom(cp, "");
					}
				}
				catch (Exception ex)
				{
				}
			}

			// Custom values are keyed by their name in the UI language; a definition without a
			// name in that language is left out.
			var dw = new DataView(PropDef);
			dw.RowFilter = "nPropClass = " + ((int) PROP_CLASS.CUSTOM).ToString();
			foreach (object w in dw)
			{
				var id = ((PropDefRow) (((DataRowView) w).Row)).idProp;
				var pv = PropVals.FindByidPropidVar(id, idVar);
				if (pv != null)
				{
					var pn = PropNames.FindByidPropidLang(id, (int) LocalLRS.Lang);
					if (pn != null)
					{
						p.NewCustom(pn.strName, pv.strVal);
						if (!hasMaterial && pn.strName == "Material" && !string.IsNullOrWhiteSpace(pv.strVal))
						{
							hasMaterial = true;
						}
					}
				}
			}

			dw.Dispose();
			return p;
		}

		/// <summary>
		/// Searches names in language l for the escaped text and returns the first definition of
		/// class pc; the same name used by another class does not match.
		/// </summary>
		public PropDefRow FindPropByName(string strName, Language l, PROP_CLASS pc)
		{
			var pnd = PropNames;
			strName = AlleVia.SMAP.Base.GeneralBase.Escape(strName);
			var dw = new DataView(pnd, "strName='" + strName + "' AND idLang=" + ((int) l).ToString(), null, DataViewRowState.CurrentRows);
			var pd = PropDef;
			foreach (DataRowView v in dw)
			{
				var p = pd.FindByidProp(((PropNamesRow) (v.Row)).idProp);
				if (p.nPropClass == (int) pc)
				{
					return p;
				}
			}

			dw.Dispose();
			return null;
		}

		/// <summary>
		/// Stores values for the standard and CAD definitions, which LoadFileProps must have
		/// created; a failure on one property is ignored so the rest still load.
		/// </summary>
		public void ReadFileProps(int idVar)
		{
			var p = new PropMan();
            var vd = VarDef.FindByidVar(idVar);
            CadServer.CADMan.ReadAllProps((I_PropMan)p, vd.strPath, true, true);
            foreach (FILE_ID sp in PropMan.StdProps())
			{
				try
				{
					PropVals.AddPropValsRow(PropDef.FindByidProp((int) PROP_CLASS.STANDARD + (int) sp), vd, p.GetStd(sp));
				}
				catch (Exception x)
				{
				}
			}

			foreach (CAD_ID sp in PropMan.CadProps)
			{
				try
				{
					PropVals.AddPropValsRow(PropDef.FindByidProp((int) PROP_CLASS.CAD + (int) sp), vd, p.GetCad(sp));
				}
				catch (Exception x)
				{
				}
			}

			// Reportable custom properties are matched by name in the first language; an unknown
			// one gets a new custom definition named the same in every supported language before
			// its value is added.
			foreach (AlleVia.SMAP.Base.PropValTwin pt in p)
			{
				if ((int) pt.SmapTyp == (int) PROP_CLASS.CUSTOM && Document.Document.IsReportableProp(pt.Name))
				{
					var pd = FindPropByName(pt.Name, Langs[0], PROP_CLASS.CUSTOM);
					if (pd == null)
					{
						pd = AddCustom(false);
                        foreach (Language l in Settings.SupportedLanguages)
						{
                            PropNames.AddPropNamesRow(pd, LangDef.FindByidLang((int)l), pt.Name);
						}
					}

					PropVals.AddPropValsRow(pd, vd, pt.strVal);
				}
			}

			OnPropsChanged();
		}

		/// <summary>
		/// Builds the variant's single stream, checks translations and GUIDs, writes it to a local
		/// copy and uploads, then writes file properties and the feature stream and uploads again.
		/// </summary>
		public bool WriteVar(int idVar, string path, LogMan lm, bool allowDelete)
		{
			var vd = VarDef.FindByidVar(idVar);
			try
			{
				var si = ToSingleStream(idVar);
				string lp;
                // On the managed platform a target not yet on the server has nothing to download,
                // so only its local path is used.
                if (Settings.ManagedPlatform)
                {
                    if (FileServer.FileExists(path))
                        lp = FileServer.DownloadForEdit(path);
                    else
                        lp = FileServer.GetLocalPath(path);
                }
                else
                {
                    lp = FileServer.DownloadForEdit(path);
                }
				// GUIDs are assigned only when FixTranslations returns false; a stream failing
				// Check ends the write with false, and a GUID failure is logged and also returns
				// false.
				var fixtxt = Editors.FixTranslations(si, LocalLRS.Lang, Langs, lm);
                if (!si.Check()) return false;
                if (!fixtxt)
				{
					try
					{
						DataGuide.lm = lm;
						DataGuide.dg.AssignGUIDs(si, lm, false, true, true);
					}
					catch (Exception ex)
					{
						lm.Log(ex, LogMan.LOG_MODE.MSG);
						return false;
					}
				}

				// The stream goes to the local copy lp, while file properties and material go
				// through the CAD server at path.
				si.Write(lp, false, null);
				FileServer.UploadAfterEdit(path, true, false);
				// Property and material errors are logged without failing the variant; a failed
				// material apply is reported as a message.
				try
				{
					var ps = ToFileProps(idVar, false, out var hm);
                    CadServer.CADMan.WriteAllProps(path, ps, true, false);

                    if (hm && Settings.ApplyMaterial)
                    {
                        lm.Log("   " + LRS.Instance["AlleVia.SMAP.PartEditor", "strAplyingMaterial", "Applying material..."], MsgBoxStyle.OkOnly, LogMan.LOG_MODE.MSG);
                        try
                        {
                            if (!CadServer.CADMan.g_ApplyMaterial(path, si, ps))
                                throw new Exception();
                        }
                        catch
                        {
                            lm.Log("   " + LRS.Instance["AlleVia.SMAP.PartEditor", "strApplyingMaterialFailed", "Applying material failed. Material won't be updated."], MsgBoxStyle.OkOnly, LogMan.LOG_MODE.MSG);
                        }
                    }
				}
				catch (Exception ex)
				{
					lm.Log(ex, LogMan.LOG_MODE.MSG);
				}

				// Feature streams go to the same local file after the properties, and the second
				// upload sends them.
				switch (FeatureType)
				{
					case FEATURE_TYPE.PIPING:
						{
							ToPiping(idVar).Write(lp);
							break;
						}

					case FEATURE_TYPE.FASTENER_SYSTEM:
						{
							ToBC(idVar).Write(lp);
							break;
						}
				}

				FileServer.UploadAfterEdit(path, true, false);
				// strOutputPath records the target, so a later Write reuses it instead of building
				// a new name.
				vd.strOutputPath = path;
				return true;
			}
			catch (Exception ex)
			{
				// On any error the target is removed when allowDelete is set, and the exception
				// still reaches the caller.
				if (allowDelete)
				{
					FileServer.DeleteFile(path, false);
				}
				throw ex;
			}
		}

		/// <summary>
		/// Takes the generic, property, BC and piping data of variant ivar from the source file;
		/// returns false when no variant matches strVarPath or checks fail.
		/// </summary>
		public bool WriteMultiPart(string strVarPath, string strSourcePath, int ivar, string strMultiPath, LogMan lm, bool allowDelete)
		{
			try
			{
				var si = ToMultiStream(strVarPath);
				if (si == null)
				{
					return false;
				}

				var sp = FileServer.DownloadForRead(strSourcePath);
				string ltp;
                if (Settings.ManagedPlatform)
                {
                    if (FileServer.FileExists(strMultiPath))
                        ltp = FileServer.DownloadForEdit(strMultiPath);
                    else
                        ltp = FileServer.GetLocalPath(strMultiPath);
                }
                else
                {
                    ltp = FileServer.DownloadForEdit(strMultiPath);
                }
				var fixtxt = Editors.FixTranslations(si, LocalLRS.Lang, Langs, lm);
                if (!si.Check()) return false;
                if (!fixtxt)
				{
					try
					{
						DataGuide.lm = lm;
						DataGuide.dg.AssignGUIDs(si, lm, false, true, true);
					}
					catch (Exception ex)
					{
						lm.Log(ex, LogMan.LOG_MODE.MSG);
						return false;
					}
				}

				var gs = new GenStream();
				// Each variable and thread row of variant ivar is copied to every part 0 to
				// nPartCount-1. Example: 2 variable rows and 3 parts add 6 rows.
				if (ivar >= 0 && gs.HasStream(sp))
				{

					// copy iparts
					gs.Read(sp, false);
					foreach (DataRow dr in gs.gds.Vars.Select("idVariant=" + ivar.ToString()))
					{
						var vr = ((GenStreamSet.VarsRow) dr);
						for (var j = 0; j <= si.ms.nPartCount - 1; j++)
						{
							si.gs.gds.Vars.AddVarsRow(vr.strVariable, j, vr.nValue, vr.strUnit);
						}
					}

					foreach (DataRow dr in gs.gds.Threads.Select("idVariant=" + ivar.ToString()))
					{
						var tr = ((GenStreamSet.ThreadsRow) dr);
						for (var j = 0; j <= si.ms.nPartCount - 1; j++)
						{
							si.gs.gds.Threads.AddThreadsRow(j, tr.strFeature, tr.strValue);
						}
					}
				}

				// Source file properties plus empty managed custom properties are written to the
				// target before the stream; failures here are ignored.
				var pm = new PropMan();
				pm.ReadFile(sp);
				try
				{
					if (Settings.ManagedPlatform)
					{
						foreach (string cp in ManagedFileMan.MANAGED_CUSTOM_PROPS)
						{
							pm.NewCustom(cp, "");
						}
					}

					pm.WriteFile(ltp, false);
				}
				catch (Exception ex)
				{
				}

				si.Write(ltp, true, null);
				var bc = new BCStream();
				// A multi-variant BC stream is cut down to variant ivar, then its rows are
				// duplicated for parts 1 onward, so part 0 keeps the rows read: 3 parts copy each
				// row twice. Select() returns a fixed array, so rows added in the loop are not
				// revisited.
				if (bc.HasStream(sp))
				{
					try
					{
						bc.Read(sp, false);
						if (!bc.IsSingle)
						{
							bc = bc.Separate(ivar);
						}

						foreach (DataRow dr in bc.bcs.Var.Select())
						{
							var vr = ((BCDataSet.VarRow) dr);
							for (var j = 1; j <= si.ms.nPartCount - 1; j++)
							{
								bc.bcs.Var.AddVarRow(j, vr.idAttr, vr.strVal, vr.numVal, vr.nValFormat, vr.nUnit);
							}
						}

						bc.Write(ltp);
					}
					catch (Exception ex1)
					{
						// A bad BC stream is logged as corrupted and the multi-part write goes on.
						lm.Log(new StreamCorruptedException("BC: " + ex1.Message), LogMan.LOG_MODE.MSG);
					}
				}

				// Piping data follows the same cut-and-duplicate steps as the BC stream.
				var pp = new PipingStream();
				if (pp.HasStream(sp))
				{
					try
					{
						pp.Read(sp, false);
						if (!pp.IsSingle)
						{
							pp = pp.Separate(ivar);
						}

						foreach (DataRow dr in pp.pps.Var.Select())
						{
							var vr = ((PipingStreamSet.VarRow) dr);
							for (var j = 1; j <= si.ms.nPartCount - 1; j++)
							{
								pp.pps.Var.AddVarRow(j, vr.iCS, vr.strAttr, vr.strVal, vr.numVal, vr.nValFormat);
							}
						}

						pp.Write(ltp);
					}
					catch (Exception ex1)
					{
						lm.Log(new StreamCorruptedException("Piping: " + ex1.Message), LogMan.LOG_MODE.MSG);
					}
				}

				FileServer.UploadAfterEdit(strMultiPath, true, true);
				return true;
			}
			catch (Exception ex)
			{
				if (allowDelete)
				{
					FileServer.DeleteFile(strMultiPath, true);
				}
				throw ex;
			}
		}

		/// <summary>
		/// VarStart gets the number of items to process, VarIncrement fires after each item and
		/// VarStop at the end.
		/// </summary>
		public delegate void VarStartEventHandler(int max);

		public event VarStartEventHandler VarStart;

		public delegate void VarIncrementEventHandler();

		public event VarIncrementEventHandler VarIncrement;
		public delegate void VarStopEventHandler();

		public event VarStopEventHandler VarStop;

		/// <summary>
		/// Returns Custom_parts under the generating folder on the VAULT platform, the source's own
		/// folder when it lies inside a standard folder, and otherwise a folder chosen by the user.
		/// </summary>
		public static string GetCustomPartsFolder(string sourceFilename, SortedDictionary<string, string> assignedPaths)
		{
			if (Settings.TargetPlatform == Settings.ETargetPlatform.VAULT)
			{
				return FileServer.BuildPath(Settings.GeneratingFolder, "Custom_parts");
			}
			var pfn = FileServer.GetParentFolderName(sourceFilename);
			foreach (string spf in Settings.StandardFoldersAll)
			{
				if (FileServer.PathInclusionPath(pfn, spf))
				{
					return pfn;
				}
			}

			return browseForCustomFolder(sourceFilename, assignedPaths);
		}

		/// <summary>
		/// Answers are cached in assignedPaths under the upper-cased source folder, so each folder
		/// is asked about once per run. Yes opens a browser rooted at the standard folder and
		/// accepts only a folder under it; cancel or an outside folder asks again, and No falls
		/// back to Custom_parts there.
		/// </summary>
		private static string browseForCustomFolder(string sourceFilename, SortedDictionary<string, string> assignedPaths)
		{
			var pfn = FileServer.GetParentFolderName(sourceFilename);
			if (assignedPaths.ContainsKey(pfn.ToUpper()))
			{
				return assignedPaths[pfn.ToUpper()];
			}

			FileServer.BrowseDialog bfd;
			while (MsgBox.Create().Show(string.Format(LRS.Instance["AlleVia.SMAP.PartEditor", "strNoConfigFolderSelectOther", "The destination path [{0}] is not located in the standard parts folder. Do you want to browse for standard parts subfolder [Yes] or use \"Custom_parts\" folder instead [No]?"], pfn), MessageBoxButtons.YesNo, MessageBoxIcon.Question, Branding.AppName) != DialogResult.No)
			{
				bfd = new FileServer.BrowseDialog();
				bfd.RootDirectory = Settings.StandardFolder;
				bfd.FileName = "";
				if (bfd.ShowDialog(FileServer.BROWSE_STYLE.bsFolderOnly, null) == DialogResult.OK && bfd.FileName.StartsWith(Settings.StandardFolder, StringComparison.OrdinalIgnoreCase))
				{
					assignedPaths.Add(pfn.ToUpper(), bfd.FileName);
					return bfd.FileName;
				}
			}

			var pcp = FileServer.BuildPath(Settings.StandardFolder, "Custom_parts");
			assignedPaths.Add(pfn.ToUpper(), pcp);
			return pcp;
		}

		/// <summary>
		/// Processes every variant even after failures, logging each step; the result is false if
		/// any variant failed.
		/// </summary>
		public bool Write(LogMan lm, InputMappingType map, Language lang, bool allowDelete)
		{
			var r = true;
			VarStart?.Invoke(VarDef.Count);
            VisNavHelper.AcceptChanges();
            bool hasDoc = false;
            // For SwConfiguration mapping a CAD session is started when none is connected, and
            // hasDoc makes sure it is quit at the end.
            if (map == InputMappingType.SwConfiguration && !CadServer.CADMan.IsConnected())
            {
                try
                {
                    CadServer.CADMan.CAD_Create_Object(false);
                }
                catch (Exception ex)
                {
                    lm.Log(ex, LogMan.LOG_MODE.MSG);
                    return false;
                }
                hasDoc = true;
            }

            m_mapIndex = 0;
            // ha caches folder choices for this call only.
            SortedDictionary<string, string> ha = new SortedDictionary<string, string>();
			foreach (VarDefRow vd in VarDef)
			{
				lm.Log(FileServer.GetDisplayPath(vd.strPath));
				var gsf = GetCustomPartsFolder(vd.strPath, ha);
				// Content Center variants have no source file yet, so the existence check is
				// skipped for them.
				if (map != InputMappingType.ContentCenter && !FileServer.FileExists(vd.strPath))
				{
					lm.Log(new PathNotFoundException(vd.strPath), LogMan.LOG_MODE.MSG);
					r = false;
				} else
				{
					// A stored output path is reused; otherwise the target is the variant's file
					// name in lang, or its source path, placed in the chosen folder.
					string tpl = vd.strOutputPath;
					if (Strings.Len(tpl) == 0)
					{
						var n = vd.strPath;
						var vn = VarNames.FindByidVaridLang(vd.idVar, (int) lang);
						if (vn != null)
						{
							n = vn.strFile;
						}

						if (map == InputMappingType.ContentCenter)
						{
							GetInventorPartFromContentCenter(vd, ref n);
						}

						tpl = FileServer.BuildPath(gsf, FileServer.GetFileName(n));
					}

					try
					{
						// A free name is found by suffixing _1, _2, and so on: with Part.ipt
						// taken, Part_1.ipt is tried, then Part_2.ipt. After copying, allowDelete
						// is set true so a failed write removes the copy; it stays true for the
						// following variants.
						if (!FileServer.ComparePaths(vd.strPath, tpl))
						{
							var c = 1;
							var nnoext = FileServer.GetFileNameWithoutExtension(tpl);
							while (FileServer.FileExists(tpl))
							{
								tpl = FileServer.BuildPath(FileServer.GetParentFolderName(tpl), nnoext + "_" + c.ToString() + "." + FileServer.GetExtensionName(tpl));
								c += 1;
							}
							FileServer.Copy(vd.strPath, tpl, true);
							allowDelete = true;
							//----> Copy cfg file, if it exists
							try
							{
								// An .asm source brings its .cfg file along, and a Solid Edge ssd
								// file is copied when present; failures in either are ignored.
								var cfgfn = FileServer.ChangeExtension(vd.strPath, "cfg");
								if (FileServer.GetExtensionName(vd.strPath).ToLower() == "asm" && FileServer.FileExists(cfgfn))
								{
									var cfgfn_new = FileServer.ChangeExtension(tpl, "cfg");
									FileServer.Copy(cfgfn, cfgfn_new, true);
								}
							}
							catch (Exception ex)
							{
							}
							try
							{
								var ssdfn = Base.Cad.SolidEdge.GetSsd(vd.strPath);
								if (FileServer.FileExists(ssdfn))
								{
									var ssdfn_new = Base.Cad.SolidEdge.GetSsd(tpl);
									FileServer.Copy(ssdfn, ssdfn_new, true);
								}
							}
							catch (Exception ex)
							{
							}
						}

						if (WriteVar(vd.idVar, tpl, lm, allowDelete))
						{
	                        // SwConfiguration mapping reduces the written copy to the variant's
	                        // configuration by opening, saving and closing it, and IPart mapping
	                        // generates the iPart member.
	                        if (map == InputMappingType.SwConfiguration)
	                        {
	                            CadServer.CADMan.g_DocOpen(tpl, true);
	                            CadServer.CADMan.g_SingleConfigurationFile(tpl, vd.strConfiguration);
	                            CadServer.CADMan.g_SaveAs(tpl, true, null);
	                            CadServer.CADMan.DocumentClose(tpl, true);
	                        }
	                        else if (map == InputMappingType.IPart)
	                        {
	                            GenerateInventorIPart(vd, tpl);
	                        }
	                        lm.Log("  >> " + FileServer.GetDisplayPath(tpl));
						} else
						{
							r = false;
						}
					}
					catch (Exception ex)
					{
						lm.Log(ex, LogMan.LOG_MODE.MSG);
						r = false;
					}
				}

				VarIncrement?.Invoke();
				lm.Log("");
			}
            // Inventor is closed only when it has no open documents left.
            if (map == InputMappingType.IPart || map == InputMappingType.ContentCenter)
                CloseInventorInstance();
            if (hasDoc)
            {
                try
                {
                    CadServer.CADMan.Quit();
                }
                catch (Exception ex)
                {
                    lm.Log(ex, LogMan.LOG_MODE.MSG);
                    r = false;
                }
            }
            VarStop?.Invoke();
            // VisNavHelper and CatVerAlias changes are accepted at the end whatever the result.
            VisNavHelper.AcceptChanges();
            CatVerAlias.AcceptChanges();
            return r;
		}
		#region "Inventor Specific"
        private static void CloseInventorInstance()
        {
            if (InvUtilities.Instance().Documents.Count == 0)
            {
                InvUtilities.CloseInstance();
            }
        }
        private static void GenerateInventorIPart(VarDefRow vdr, string npath)
        {
            InvUtilities.GenerateIPartMember(npath, vdr.strConfiguration);
        }
        /// <summary>
        /// Fetches the next Content Center part into vdr.strPath and advances m_mapIndex. If nfile
        /// lacks that extension it is appended and slashes become underscores: M6/20 with .ipt
        /// becomes M6_20.ipt.
        /// </summary>
        private string GetInventorPartFromContentCenter(VarDefRow vdr, ref string nfile)
        {
            vdr.strPath = InvUtilities.GetPartFromContentCenter(m_ContentFamilyIndexes[m_mapIndex], m_ContentFamily);
            m_mapIndex += 1;
            var itemp = ".";
            itemp += FileServer.GetExtensionName(vdr.strPath);
            if (!nfile.EndsWith(itemp))
            {
                nfile += itemp;
                nfile = nfile.Replace("\\", "_");
                nfile = nfile.Replace("/", "_");
            }
            return nfile;
        }
		#endregion
		/// <summary>
		/// Writes each variant back into its source file or, with makeCopy, into a new copy in the
		/// custom-parts folder, recording each written path in TargetFiles.
		/// </summary>
		public bool WriteSingle(SortedList SourceFiles, SortedList TargetFiles, LogMan lm, bool makeCopy, Language lng)
		{
            var r = true;
			var ha = new SortedDictionary<string, string>();

            VarStart?.Invoke(VarDef.Rows.Count);

            foreach (VarDefRow vd in VarDef.Rows)
			{
				var spath = vd.strPath;
				lm.Log(FileServer.GetDisplayPath(spath));
				var doc = ((Document.StdDocument) SourceFiles[spath]);
				var dfp = "";
				if (!FileServer.FileExists(spath))
				{
					lm.Log(new PathNotFoundException(spath), LogMan.LOG_MODE.MSG);
					r = false;
				} else
				{
					string lfp;
					if (makeCopy)
					{
						if (lng == Language.Default)
						{
							lng = LocalLRS.Lang;
						}

						var gsf = GetCustomPartsFolder(spath, ha);
						var vn = VarNames.FindByidVaridLang(vd.idVar, (int) lng);
						if (vn != null)
						{
							dfp = FileServer.BuildPath(gsf, vn.strFile);
						} else
						{
							dfp = spath;
						}

						var c = 1;
						// The version token in the name is updated: with document version 3 and
						// header version 4, Bolt_v3.ipt becomes Bolt_v4, which then gets the
						// source extension and a _1, _2 suffix if taken.
						var nnoext = FileServer.GetFileNameWithoutExtension(dfp.Replace("_v" + doc.GUIDVer.Version.ToString(), "_v" + rowHeader.partVersion));
						dfp = FileServer.BuildPath(gsf, nnoext + "." + FileServer.GetExtensionName(spath));
						while (FileServer.FileExists(dfp))
						{
							dfp = FileServer.BuildPath(gsf, nnoext + "_" + c.ToString() + "." + FileServer.GetExtensionName(spath));
							c += 1;
						}
						lfp = FileServer.GetLocalPath(dfp);

						try
						{
							FileServer.Copy(FileServer.GetLocalPath(spath), lfp, true);
							try
							{
								var cfgfn = FileServer.ChangeExtension(spath, "cfg");
								if (FileServer.GetExtensionName(spath).ToLower() == "asm" && FileServer.FileExists(cfgfn))
								{
									var cfgfn_new = FileServer.ChangeExtension(dfp, "cfg");
									FileServer.Copy(cfgfn, cfgfn_new, true);
								}
							}
							catch (Exception ex)
							{
							}
							try
							{
								var ssdfn = Base.Cad.SolidEdge.GetSsd(spath);
								if (FileServer.FileExists(ssdfn))
								{
									var ssdfn_new = Base.Cad.SolidEdge.GetSsd(dfp);
									FileServer.Copy(ssdfn, ssdfn_new, true);
								}
							}
							catch (Exception ex)
							{
							}
						}
						catch (Exception ex)
						{
							// Copy failures are logged and mark the result false.
							lm.Log(ex, LogMan.LOG_MODE.MSG);
							r = false;
						}
					} else
					{
						dfp = spath;
						lfp = FileServer.GetLocalPath(dfp);
					}

					try
					{
						// allowDelete follows makeCopy, so a failed write can delete a copy but
						// not a file written in place.
						if (WriteVar(vd.idVar, lfp, lm, allowDelete:makeCopy))
						{
							FileServer.UploadAfterEdit(dfp, true, true);
							lm.Log("  >> " + FileServer.GetDisplayPath(dfp));
							// TargetFiles is keyed and valued by the written path, and an existing
							// key is not added twice.
							if (!TargetFiles.Contains(dfp))
							{
								TargetFiles.Add(dfp, dfp);
							}
						} else
						{
							r = false;
						}
					}
					catch (Exception ex)
					{
						lm.Log(ex, LogMan.LOG_MODE.MSG);
						r = false;
					}

					// Progress advances only for variants whose source exists.
					VarIncrement?.Invoke();
					lm.Log("");
				}
			}

			VarStop?.Invoke();
            VisNavHelper.AcceptChanges();
            CatVerAlias.AcceptChanges();
            return r;
		}

		/// <summary>
		/// Writes one multi-part file per SourceFiles entry, keyed by file path with a StdDocument
		/// as value, into a copy named after its target path with a _Var_Gen suffix.
		/// </summary>
		public bool WriteMulti(SortedList SourceFiles, SortedList TargetFiles, LogMan lm, bool allowDelete)
		{
            var r = true;
			var ha = new SortedDictionary<string, string>();

			VarStart?.Invoke(SourceFiles.Count);

            foreach (string fn in SourceFiles.Keys)
			{
				lm.Log(FileServer.GetDisplayPath(fn));
				var doc = ((Document.StdDocument) SourceFiles[fn]);
				string spath = doc.SourceFP;
				var vfp = GetCustomPartsFolder(spath, ha);
				var iv = doc.iVariant;
				// A SourceFP shorter than two characters is treated as missing and the key is used
				// as the source.
				if (Strings.Len(spath) < 2)
				{
					spath = fn;
				}

				if (!FileServer.FileExists(spath))
				{
					lm.Log(new PathNotFoundException(spath), LogMan.LOG_MODE.MSG);
					r = false;
				} else
				{
					// Name comes from TargetFiles or the key with the version token updated and
					// _Var_Gen added: Nut_v2.par with document version 2 and header version 3
					// becomes Nut_v3_Var_Gen.par, or Nut_v3_Var_Gen_1.par if that exists.
					string newfp = System.Convert.ToString(TargetFiles[fn]);
                    if (string.IsNullOrWhiteSpace(newfp))
                        newfp = fn;

                    var c = 1;
					var nnoext = FileServer.GetFileNameWithoutExtension(newfp.Replace("_v" + doc.Version.ToString(), "_v" + rowHeader.partVersion)) + "_Var_Gen";
                    newfp = FileServer.BuildPath(vfp, nnoext + "." + FileServer.GetExtensionName(fn));
					while (FileServer.FileExists(newfp))
					{
						newfp = FileServer.BuildPath(vfp, nnoext + @"_" + c.ToString() + "." + FileServer.GetExtensionName(fn));
						c += 1;
					}

					try
					{
						FileServer.Copy(spath, newfp, true);
						if (WriteMultiPart(fn, spath, iv, newfp, lm, allowDelete))
						{
                            // A local file on the managed platform has its stored UID cleared
                            // after the write.
                            if (Settings.ManagedPlatform && FileServer.IsLocal(newfp))
                            {
                                ((BaseFileMan) FileServer.mfm).ClearUID(new UriPath(newfp), false);
                            }
                            lm.Log("  >> " + FileServer.GetDisplayPath(newfp));
						} else
						{
							r = false;
						}
						// TargetFiles maps the source key to the new path, only if the key is not
						// there yet.
						if (!TargetFiles.Contains(fn))
						{
							TargetFiles.Add(fn, newfp);
						}
						//----> Copy cfg file, if it exists
						try
						{
							// Companion .cfg and ssd files are copied and checked in; errors are
							// ignored.
							var cfgfn = FileServer.ChangeExtension(spath, "cfg");
							if (FileServer.GetExtensionName(spath).ToLower() == "asm" && FileServer.FileExists(cfgfn))
							{
								var cfgfn_new = FileServer.ChangeExtension(newfp, "cfg");
								FileServer.Copy(cfgfn, cfgfn_new, true);
								FileServer.CheckIn(cfgfn_new);
							}
						}
						catch (Exception ex)
						{
						}
						try
						{
							var ssdfn = Base.Cad.SolidEdge.GetSsd(spath);
							if (FileServer.FileExists(ssdfn))
							{
								var ssdfn_new = Base.Cad.SolidEdge.GetSsd(newfp);
								FileServer.Copy(ssdfn, ssdfn_new, true);
								FileServer.CheckIn(ssdfn_new);
							}
						}
						catch (Exception ex)
						{
						}
					}
					catch (Exception ex)
					{
						lm.Log(ex, LogMan.LOG_MODE.MSG);
						r = false;
					}
				}

				VarIncrement?.Invoke();
				lm.Log("");
			}

			VarStop?.Invoke();
            VisNavHelper.AcceptChanges();
            return r;
		}

		/// <summary>
		/// Localized wildcard text; patterns hold it in square brackets.
		/// </summary>
		public static string OriginalPartnameWildcard
		{
			get { return LRS.Instance["AlleVia.SMAP.BulkPartAdder", "OriginalPartNameWildcard", "Original Part Name"]; }
		}

		/// <summary>
		/// Fills ExtVarNames with one row per source file and language, expanding each language's
		/// extCommonPattern with that file's part name.
		/// </summary>
		public void GenerateExtPatterns(SortedList SourceFiles)
		{
			ExtVarNames.Clear();

			var keys = SourceFiles.GetKeyList();
			for (var n = 0; n <= SourceFiles.Count - 1; n++)
			{
                var s = keys[n].ToString();
				var sd = ((Document.StdDocument) SourceFiles[s]);
				var si = new SMAPInfo();
				var pSt = new PropMan();
				string sp;
				try
				{
					// Reads the stream and file properties from a local copy, from SourceFP for
					// local documents and FilePath otherwise; read errors are ignored.
					sp = sd.StatusID == STATUS.LOCAL ? FileServer.DownloadForRead(sd.SourceFP) : FileServer.DownloadForRead(sd.FilePath);
					si.Read(sp, true, false, false);
					pSt.ReadFile(sp);
				}
				catch (Exception ex)
				{
				}

				SingleStream ssits;
				switch (si.nStreamType)
				{
					case STREAM_TYPE.SINGLE_STREAM:
						{
							ssits = si.ss;
							break;
						}

					case STREAM_TYPE.MULTI:
						{
							// For a multi-part file the document's variant is used, and its
							// generic properties are merged into pSt.
							ssits = si.ms[sd.iVariant];
							if (!(si.gs is null))
							{
								si.gs.AddPropsTo(pSt, sd.iVariant);
							}

							break;
						}

					default:
						{
							throw new InvalidSmapInfoException(s);
						}
				}
				foreach (Language l in Langs)
				{
					var strn = "";
					// The part name in that language is used, or any available name when it is
					// missing or empty.
					if (ssits.HasLang(l))
					{
						strn = ssits.LD(l).strPartName;
					}
					if (strn.Length == 0)
					{
						strn = ssits.strAnyPartName();
					}

					var ld = LangDef.FindByidLang((int) l);
					var comp = ld.extCommonPattern;
					// With W the wildcard text, [W] becomes the whole name. The loop then handles
					// [W#a-b] tokens, 1-based and inclusive, and stops at the first token without
					// a closing bracket, a # inside it or exactly one dash.
					comp = comp.Replace("[" + OriginalPartnameWildcard + "]", strn);
					while (true)
					{
						var idxOpnb = comp.IndexOf("[" + OriginalPartnameWildcard);
						if (idxOpnb < 0)
						{
							break;
						}

						var idxOpne = comp.IndexOf("]", idxOpnb + 1);
						if (idxOpne < 0)
						{
							break;
						}

						var idxHsh = comp.IndexOf("#", idxOpnb + 1);
						if (idxHsh < 0 | idxHsh > idxOpne)
						{
							break;
						}

						var ra = comp.Substring(idxHsh + 1, idxOpne - idxHsh - 1).Split('-');
						if (ra.Length != 2)
						{
							break;
						}

						try
						{
							// Name ABCDEFG with [W#2-4] gives BCD; [W#3-99] on ABCDE clamps the
							// end and gives CDE; a reversed range or non-numeric bounds insert the
							// whole name. Replace swaps every copy of the same token at once.
							var start = Convert.ToInt32(ra[0]) - 1;
							var end = Convert.ToInt32(ra[1]) - 1;
							if (start < 0)
							{
								start = 0;
							}

							if (end >= strn.Length)
							{
								end = strn.Length - 1;
							}

							if (end >= start)
							{
								comp = comp.Replace(comp.Substring(idxOpnb, idxOpne - idxOpnb + 1), strn.Substring(start, end - start + 1));
							} else
							{
								comp = comp.Replace(comp.Substring(idxOpnb, idxOpne - idxOpnb + 1), strn);
							}
						}
						catch (Exception ex)
						{
							comp = comp.Replace(comp.Substring(idxOpnb, idxOpne - idxOpnb + 1), strn);
						}
					}

					// The stored name has shortcuts removed, while the pattern is expanded with
					// the raw name.
					ExtVarNames.AddExtVarNamesRow(ld, s, Document.DefCharSet.RemoveShortcuts(strn), comp);
				}
			}
		}
	}
}
