/*
 * Presents one language of a multi-language part description (a MultiInfo) as single-language
 * tables: a header row, property rows and one PartVal row per part variant, with a column per
 * property. Rebind and the private On…Changed handlers copy MultiInfo into these tables in a
 * cascade (category, then properties, then part values), and they also run when the bound
 * MultiInfo raises its change events. Update, UpdateHeader, UpdateProps and UpdateVars write edits
 * back the other way. Loading starts from files or database documents, collects their custom
 * properties and can restore a saved extension template, which GenerateExtPatterns uses to build
 * new part names.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;

using System.Windows.Forms;
using C1.Win.C1FlexGrid;

using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;
using static AlleVia.SMAP.Base.Cad.CadServer;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.Unicad;

using Microsoft.VisualBasic;

namespace AlleVia.SMAP.BulkPartAdder
{
	/// <summary>
	/// Inherits the Header, Props and PartVal tables it fills; those tables hold only copies, and
	/// the bound MultiInfo stays the shared source that every rebuild reads from.
	/// </summary>
	public class SingleLangEditReport : SingleLangEditSet
	{
		//data
		protected MultiInfo mi;
		/// <summary>
		/// Language whose names, category and values are shown; each rebuild reads MultiInfo rows
		/// for this language id.
		/// </summary>
		protected Language m_lang;
		/// <summary>
		/// Decides in OnVarsChanged whether a placeholder PartVal row with id -1 is added and what
		/// it contains.
		/// </summary>
		protected InputMappingType map = InputMappingType.None;

		private string m_strParentFOP;
		/// <summary>
		/// Static, so the ParentConfiguration value is shared by every instance, unlike ParentFOP.
		/// </summary>
		private static string m_strParentConfiguration;
		private string m_PartType;

		/// <summary>
		/// Static category cache shared by all instances: each constructor replaces it, disposing
		/// any instance nulls it, and Rebind recreates it when it is null.
		/// </summary>
		public static CatDict Categories { get; set; }
        
		/// <summary>
		/// Filled by LoadExisting and LoadExt; GenerateExtPatterns walks it in sorted key order.
		/// </summary>
		public SortedList SourceFiles = null;	// OFileName -> StdDocument
		public SortedList TargetFiles = null;
        
		public static string m_InvContentCenterSelCatStr = "";
		public static string m_InvIPartPathStr = "";

		/// <summary>
		/// Used by UpdateHeader only while MyCat is true: true writes the category branch and spec
		/// to every language of MultiInfo, false to the current language only.
		/// </summary>
		public bool NewCat = true; //all langs
		/// <summary>
		/// When true, UpdateHeader clears the category GUID in MultiInfo so a new category is
		/// created; LoadCat and setting MyCatVer to false reset it.
		/// </summary>
		public bool MyCat = true; //is category correspondent to set of properties?
		/// <summary>
		/// Set only by LoadExt, recording the category the extension started from.
		/// </summary>
		public int SourceCatID;

		/// <summary>
		/// Subscribing to Disposed lets the shared static Categories cache be released when this
		/// control goes away.
		/// </summary>
		public SingleLangEditReport(Language lang, InputMappingType mapping = InputMappingType.None)
		{
			//init category dict.
            Disposed += new EventHandler(SingleLangEditReport_Disposed);
			m_lang = lang;
			map = mapping;
			Categories = new CatDict();
		}
        
		/// <summary>
		/// Disposes and nulls the static cache, so other live instances lose it too until their
		/// next Rebind recreates it.
		/// </summary>
		private void SingleLangEditReport_Disposed(object sender, EventArgs e)
		{
			if (Categories != null)
			{
				Categories.Dispose();
				Categories = null;
			}
		}

		/// <summary>
		/// Assigning a MultiInfo moves the four change subscriptions to it and rebuilds all local
		/// tables from it.
		/// </summary>
		public MultiInfo DataSource
		{
			get { return mi; }
			set
			{
				//unsubscribe
				if (mi != null)
				{
					// Detaching from the previous MultiInfo stops its events from rebuilding these
					// tables after rebinding.
					mi.HeaderChanged -= new MultiInfo.HeaderChangedEventHandler(OnHeaderChanged);
					mi.CategoryChanged -= new MultiInfo.CategoryChangedEventHandler(OnCategoryChanged);
					mi.PropsChanged -= new MultiInfo.PropsChangedEventHandler(OnPropsChanged);
					mi.VarsChanged -= new MultiInfo.VarsChangedEventHandler(OnVarsChanged);
				}
                
				mi = value;
                
				//subscribe
				if (mi != null)
				{
					mi.HeaderChanged += new MultiInfo.HeaderChangedEventHandler(OnHeaderChanged);
					mi.CategoryChanged += new MultiInfo.CategoryChangedEventHandler(OnCategoryChanged);
					mi.PropsChanged += new MultiInfo.PropsChangedEventHandler(OnPropsChanged);
					mi.VarsChanged += new MultiInfo.VarsChangedEventHandler(OnVarsChanged);
				}

				// Rebind dereferences mi in OnHeaderChanged, so it is skipped when the new value
				// is null.
				if (mi != null) Rebind();
			}
            
		}

		/// <summary>
		/// Changing the language rebuilds every table; assigning the current value does nothing.
		/// </summary>
		public Language Lang
		{
			get { return m_lang; }
			set
			{
				if (m_lang != value)
				{
					// Rebind runs before LangChanged is raised, so listeners already see the
					// tables in the new language.
					m_lang = value;
					Rebind();
					if (LangChanged != null) LangChanged(value);
				}
			}
		}

		/// <summary>
		/// Null when MultiInfo has no definition row for the current language; requires a bound
		/// DataSource.
		/// </summary>
		protected MultiInfoSet.LangDefRow LangRow
		{
			get { return mi.LangDef.FindByidLang((int)Lang); }
		}

		public delegate void LangChangedEventHandler(Language l);
		public event LangChangedEventHandler LangChanged;

		/// <summary>
		/// The setter triggers no rebuild; a new mapping shows only at the next OnVarsChanged.
		/// </summary>
		public InputMappingType Mapping
		{
			get { return map; }
			set
			{
				map = value;
			}
		}
        
		public string ParentFOP
		{
			get { return m_strParentFOP; }
			set { m_strParentFOP = value; }
		}
        
		public string ParentConfiguration
		{
			get { return m_strParentConfiguration; }
			set { m_strParentConfiguration = value; }
		}

		public string PartType
		{
            
			get { return m_PartType; }
			set { m_PartType = value; }
		}

		//extension handling
		public ExtPropSet ext = null;
		/// <summary>
		/// Extension mode is on whenever ext is assigned; LoadExt assigns it when a saved template
		/// is accepted.
		/// </summary>
		public bool Extending { get { return ext != null; } }

		/// <summary>
		/// Requires ext to be set; when its header table is empty a row is created from the
		/// DataSource GUID and part version with an empty pattern and the flag false.
		/// </summary>
		internal ExtPropSet.HeaderRow extHeader
		{
			get
			{
				if (ext.Header.Rows.Count == 0) ext.Header.AddHeaderRow(DataSource.CatGUID, DataSource.PartVersion, "", false); //also the case of loading previous ext
				return ext.Header[0];
			}
		}

		/// <summary>
		/// Builds a temp-directory file name from the category GUID, the version as an integer and
		/// an optional language symbol, e.g. ext_{guid}_{versionInteger}_{symbol}.xml, or
		/// ext_{guid}_{versionInteger}.xml when lang is 0.
		/// </summary>
		protected string GetExtXMLPath(string catGuid, string partVer, Language lang = default(Language))
		{
			var sv = new SmapVersion(partVer);
			// Language value 0, the default argument, gives the language-neutral file name that
			// LoadExt falls back to.
			string ls = ((int)lang == 0) ? "" : "_" + LRS.LangToSymbol(lang);
			return FileServer.BuildPath(FileServer.GetTempDirectory(), "ext_" + catGuid + "_" + sv.ToInteger().ToString() + ls + ".xml");
		}

		/// <summary>
		/// Saves the extension tables without schema, keyed by the original part version and
		/// current language.
		/// </summary>
		public void ExtWriteXML()
		{
			FileServer.WriteXML(ext, GetExtXMLPath(DataSource.CatGUID, DataSource.OriginalPartVersion, Lang), XmlWriteMode.IgnoreSchema);
		}

		//header handling
		public delegate void MyCatVerChangedEventHandler(bool myCatVer);
		public event MyCatVerChangedEventHandler MyCatVerChanged;
		private bool m_CatVer = true;
		/// <summary>
		/// False marks that the category version still has to be replaced before saving;
		/// CheckMyCatVer asks the user for that.
		/// </summary>
		public bool MyCatVer
		{
			get { return m_CatVer; }
			set
			{
				if (value != m_CatVer)
				{
					m_CatVer = value;
					if (MyCatVerChanged != null) MyCatVerChanged(value);
				}
				// Runs even when the value is unchanged, so any assignment of false also clears
				// MyCat.
				if (!value) MyCat = false;
			}
		}

		/// <summary>
		/// Starting from the header version, raises Minor by 10 until the database has no category
		/// for that branch and version (lookup returns below zero). E.g. Major 1, Minor 0: tries
		/// Minor 10, then 20 if 10 is taken. The current version is never returned.
		/// </summary>
		public SmapVersion GetFreeCatVer()
		{
			string strBranch = FileServer.TrimSlash(rowHeader.strCatBranch);
			SmapVersion SV = new SmapVersion(rowHeader.partVersion);
			var id_cat = 0;
			// id_cat starts at 0 so the loop runs at least once.
			while (id_cat >= 0)
			{
				SV = new SmapVersion(SV.Major, SV.Minor + 10, SV.Revision);
				id_cat = DBCat.GetCatID_bybranchver(strBranch, SV.ToInteger());
			}
			return SV;
		}

		/// <summary>
		/// Returns true at once when the version is already accepted; otherwise offers the next
		/// free version and returns false if the user declines.
		/// </summary>
		public bool CheckMyCatVer()
		{
			if (MyCatVer) return true;

			SmapVersion SV = GetFreeCatVer();

			string strBranch = FileServer.TrimSlash(rowHeader.strCatBranch);
			if (MsgBox.Create().Show(
					Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaCatVerChangeNeeded1", "#<bpaCatVerChangeNeeded1>"] + "\r\n\r\n" +
					string.Format(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaCatVerChangeNeeded2", "#<bpaCatVerChangeNeeded2>"], SV.ToString()) + "\r\n" +
					Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaCatVerChangeNeeded3", "#<>"] + "\r\n",
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Question,
					LogMan.strApp) != DialogResult.Yes)
				return false;
			// Accepting writes the new version into the local header only; UpdateHeader later
			// copies it to MultiInfo.
			rowHeader.partVersion = SV.ToString();
			MyCatVer = true;
			if (HeaderChanged != null) HeaderChanged();
			return true;
		}

		//-------BEGIN Loading----------
		private bool bLoading = false;

		/// <summary>
		/// Ignored while Rebind reloads categories, so selections fired during that reload cannot
		/// replace the loaded category.
		/// </summary>
		public void LoadCat(int id_cat)
		{
			// bLoading is set only around Categories.DB_Load in Rebind.
			if (bLoading) return;
			DataSource.LoadCat((Category) Categories[id_cat]);
			MyCatVer = false;
			MyCat = false;
		}

		/// <summary>
		/// Starts a new part set from CAD files: clears variants, takes a free version, and
		/// collects custom properties found in the files.
		/// </summary>
		public void LoadExisting(string[] aFiles)
		{
			DataSource.ClearVars();
			Clear();

			// rowHeader recreates a default header row when the header table is empty, so this
			// works on cleared tables.
			rowHeader.partVersion = GetFreeCatVer().ToString();
			MyCatVer = true;
			MyCat = false;
            
			SourceFiles = new SortedList();
			foreach (string strFile in aFiles)
			{
				StdDocument doc = new StdDocument(strFile);
				// SortedList.Add throws on a duplicate key, so the same path twice in aFiles stops
				// the load here, outside the try.
				SourceFiles.Add(strFile, doc);
                
				//add variable properties (custom)
				try
				{
					PropMan pr = new PropMan();
					CADMan.ReadAllProps(pr, strFile, true, true);
					foreach (PropValTwin pv in pr)
					{
						// Adds a custom property only when no local property has that name yet; an
						// exception while reading a file is caught and that file adds nothing.
						if (pv.SmapTyp == PROP_CLASS.CUSTOM && this.FindPropByName(pv.Name) == null) DataSource.AddCustom(pv.Name, Lang);
					}
				} catch (Exception e)
				{
				}
			}
		}

		/// <summary>
		/// Loads an existing category and its database documents; with a form it may restore a
		/// saved extension template. Returns true only when a template was loaded.
		/// </summary>
		public bool LoadExt(int id_cat, int[] id_docs, System.Windows.Forms.Form form)
		{
			DataSource.ClearVars();
			Clear();

			SourceCatID = id_cat;

			LoadCat(id_cat);
			rowHeader.partVersion = GetFreeCatVer().ToString();
			MyCatVer = true;
			MyCat = false;

			SourceFiles = new SortedList();
			foreach (int id_doc in id_docs)
			{
				StdDocument doc = new StdDocument(id_doc);
				string strFile = doc.DisplayPath();
				SourceFiles.Add(strFile, doc);

				//add variable properties (custom)
				try
				{
					PropMan pr = new PropMan();
					// For identified documents the properties are read from the source path
					// instead of the display path.
					if (doc.StatusID == STATUS.SMAP_IDENTIFIED) strFile = doc.SourceFP;
					CADMan.ReadAllProps(pr, strFile, true, true);
					foreach (PropValTwin pv in pr)
					{
						if (pv.SmapTyp == PROP_CLASS.CUSTOM && this.FindPropByName(pv.Name) == null) DataSource.AddCustom(pv.Name, Lang);
					}
				}
				catch (Exception e)
				{
				}
			}

			//get ext?
			if (form != null)
			{
				// Looks for the language-specific template first and falls back to the
				// language-neutral file name.
				string xmlPath = GetExtXMLPath(DataSource.CatGUID, DataSource.PartVersion, Lang);
				if (!FileServer.FileExists(xmlPath))
					xmlPath = GetExtXMLPath(DataSource.CatGUID, DataSource.PartVersion);
                
				if (FileServer.FileExists(xmlPath) && MessageBox.Show(form, Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaConfirmExtendFromSaved", "Do you want to load previously used extension template for this category?"], form.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
				{
					// The template's first header row supplies the category GUID, version and
					// common pattern used below.
					DataSet ds = new ExtPropSet();
					FileServer.ReadXML(ds, xmlPath);
					int catId = DBCat.GetCatID_byGUIDver(((ExtPropSet)ds).Header.FirstOrDefault().guidCat, new SmapVersion(((ExtPropSet)ds).Header.FirstOrDefault().partVersion).ToInteger());
					// LoadCat here leaves MyCatVer and MyCat false again, so CheckMyCatVer will
					// ask for a new version later.
					if (catId > 0)  LoadCat(catId);
					ext = new ExtPropSet();
					// With no matching category in the database, the version stored in the
					// template is kept.
					if (catId <= 0) DataSource.rowHeader.partVersion = ((ExtPropSet)ds).Header.FirstOrDefault().partVersion;
					DataSource.LangDef.FindByidLang((int) Lang).extCommonPattern = ((ExtPropSet) ds).Header.FirstOrDefault().strCommonPattern;
					foreach ( ExtPropSet.PropsRow r in ((ExtPropSet) ds).Props.Rows )
					{
						// Template properties are matched by name, language and class; missing
						// ones are created below.
						MultiInfoSet.PropDefRow p = DataSource.FindPropByName(r.strName, Lang, (PROP_CLASS)r._nPropClass);
						if (p == null)
						{
							// A new property gets names in every language: the template name when
							// the property cache lacks it, otherwise the cached localized name for
							// each language the cache entry has.
							p = DataSource.AddChar(r.strUnitClass, r.strUnit, r.strVariable);
							PropDef pd = DBCache.Properties.FindByNameSmTyp(r.strName, (PROP_CLASS)r._nPropClass);
							if (pd == null)
							{
								foreach ( Language l in DataSource.Langs )
								{
									DataSource.PropNames.AddPropNamesRow(p, DataSource.LangDef.FindByidLang((int) l), r.strName);
								}
							}
							else
							{
								pd.LoadML();
								foreach (Language l in DataSource.Langs)
								{
									if (pd.HasLang(l))
									{
										pd.Lang = l;
										DataSource.PropNames.AddPropNamesRow(p, DataSource.LangDef.FindByidLang((int)l), pd.Name);
									}
								}
								// The cached PropDef is switched between languages to read names,
								// so its language is restored afterwards.
								pd.Lang = LocalLRS.Lang;
							}
						}
						p.extValCount = r.nExtValCount;
						p.extAddToPartName = r.bAddToPartName;
						// Values are read for ids 0 to count-1; e.g. count 3 copies rows 0, 1 and
						// 2.
						for (int i = 0; i <= r.nExtValCount - 1; i++)
						{
							ExtPropSet.ExtPropValRow e = ((ExtPropSet) ds).ExtPropVal.FindBy_idProp_idVal(r._idProp, i);
							DataSource.ExtPropVals.AddExtPropValsRow(p, i, e.strValue, e.strNormCode);
						}
					}
					// ext is set by now, so these rebuilds also fill the extension tables from
					// MultiInfo.
					OnHeaderChanged();
					OnPropsChanged();
					return true;
				}
			}
			return false;
		}

		//-------END Loading----------

		//-------BEGIN Data Control----------

		//access
		public HeaderRow rowHeader
		{
			// Creates a default header row (version 1.0, current date, empty strings) whenever the
			// table is empty, so callers never see a missing row.
			get
			{
				//init if empty
				if (Header.Rows.Count == 0) Header.AddHeaderRow("1.0", DateTime.Now.ToString(), "", "", "", "", "", "", "");
				return Header[0];
			}
		}

		//assorted

		public string EndCategory
		{
			// Returns the text after the last category separator; with branch A, B, C joined by
			// the separator it gives C, and with no separator the whole branch.
			get
			{
				string cb = rowHeader.strCatBranch;
				int i = cb.LastIndexOf(General.CATEGORY_SEPARATOR);
				if (i < 0) return cb;
				return cb.Substring(i+1);
			}
		}

		/// <summary>
		/// Name is escaped before being put in the filter. One match is returned; several matches
		/// are narrowed to classes up to STANDARD, and zero or several remaining give null.
		/// </summary>
		public PropsRow FindPropByName(string name)
		{
			DataView dv = new DataView(Props);
			//escape for DataView
			dv.RowFilter = "strName='" + GeneralBase.Escape(name) + "'";
			if (dv.Count == 0) return null;
			if (dv.Count == 1)
			{
				var p = (PropsRow)dv[0].Row;
				dv.Dispose();
				return p;
			}
            //2 => prefer std class
            dv.RowFilter = "strName='" + GeneralBase.Escape(name) + "' AND _nPropClass<=" + ((int)PROP_CLASS.STANDARD).ToString();
            // Still ambiguous after narrowing means no single answer, so null is returned.
            if (dv.Count == 1)
            {
                var p = (PropsRow) dv[0].Row;
                dv.Dispose();
                return p;
            }
            return null;
		}

		/// <summary>
		/// Returns false and logs every mandatory column that has a null or empty value in any real
		/// part row; the placeholder row with id -1 is not checked.
		/// </summary>
		public bool CheckEmptyProps(LogMan lm)
		{
			string strEmptyList = "";
			foreach (DataColumn c in PartVal.Columns)
			{
				//property levels to avoid
				bool bMand = !c.ColumnName.StartsWith("_");

				//strName
				string strName = "";

				//custom
				if (c.Ordinal >= FIRST_PROP_COL)
				{
					// A property column counts as mandatory only when a property of exactly that
					// name exists and MultiInfo marks it mandatory.
					PropsRow pr = FindPropByName(c.ColumnName);
					if (pr == null) bMand = false;
					else bMand = mi.IsMandatoryProp(pr._idProp);
					strName = c.ColumnName;
				}
				else //special
				{
					// Fixed columns are mandatory unless their name starts with an underscore;
					// their displayed name is localized by column name.
					strName = LocalLRS.GetStr(c.ColumnName);
				}

				//Check
				if (bMand)
				{
					foreach (PartValRow r in PartVal)
					{
						// Each column is listed at most once, at its first empty value.
						if (r._idPart >= 0 & (r.IsNull(c) || Strings.Len(r[c]) == 0))
						{
							strEmptyList += strName + "\r\n";
							break;
						}
					}
				}
			}

			// All empty columns are reported in a single message.
			if (strEmptyList.Length > 0)
			{
				lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaMandatoryValueEmpty", "#<bpaMandatoryValueEmpty>"] + "\r\n\r\n" + strEmptyList, MsgBoxStyle.Exclamation, LogMan.LOG_MODE.ALL | LogMan.LOG_MODE.MSG);
				return false;
			}

			return true;
		}

		/// <summary>
		/// Pending edits are pushed into MultiInfo first, so they are not lost when the tables are
		/// next rebuilt from it.
		/// </summary>
		public void RemovePart(int idPart)
		{
			UpdateVars(); //bring changes to MultiInfo
			DataSource.RemoveVar(idPart);
		}

		/// <summary>
		/// For each CAD, file or custom property whose name matches exactly one SMAP property,
		/// copies every part's SMAP column value into that property's suffixed column.
		/// </summary>
		public void SyncProps()
		{
            foreach (PropsRow r in Props)
				if (r._nPropClass == (int)PROP_CLASS.CAD | r._nPropClass == (int)PROP_CLASS.STANDARD | r._nPropClass == (int)PROP_CLASS.CUSTOM)
					if (Props.Select("strName='" + GeneralBase.Escape(r.strName) + "' AND _nPropClass=" + ((int)PROP_CLASS.SMAP).ToString()).Length == 1)
						foreach (PartValRow pv in PartVal.Rows) pv[GetPropColName(r)] = pv[r.strName];
		}

		/// <summary>
		/// Finds the first non-CAD, non-file, non-custom property named like the localized material
		/// label and copies its values into CAD-specific material columns.
		/// </summary>
		public void SyncMaterialProps()
		{
			PropsRow pr = null;
			string strMaterial = LocalLRS.GetMulStr("strMaterial", Lang);
			foreach (PropsRow p in Props)
			{
				pr = p;
				switch ((PROP_CLASS)pr._nPropClass)
				{
					case PROP_CLASS.CAD:
					case PROP_CLASS.STANDARD:
					case PROP_CLASS.CUSTOM:
						pr = null;
						break;
					
					default:
						if (pr.strName == strMaterial) break;
						pr = null;
						break;
				}
				if (pr != null) break;
			}

			if (pr != null)
			{
				string strName = null;
				// Inventor and SolidWorks get a single CAD column; other CAD types get custom
				// Material and MaterialLib properties, created in every language when their
				// columns are missing.
				switch (CADMaster.CADType)
				{
					case CAD_TYPE.CAD_INVENTOR:
					case CAD_TYPE.UCCT_SOLIDWORKS:
						strName = strMaterial + " (" + LocalLRS.GetStr("strCad") + ")";
						foreach (PartValRow r in PartVal.Rows) r[strName] = r[strMaterial];
						break;

					default:
						// Column presence is the test for whether the custom properties already
						// exist.
						strName = "Material (" + LocalLRS.GetStr("strCustom") + ")";
						bool b1 = false;
						bool b2 = false;
						string strName2 = "MaterialLib" + " (" + LocalLRS.GetStr("strCustom") + ")";
						foreach (DataColumn c in PartVal.Columns)
						{
							if (c.ColumnName == strName) b1 = true;
							else if (c.ColumnName == strName2) b2 = true;
						}
						if (!b1)
						{
							foreach (MultiInfoSet.LangDefRow r in DataSource.LangDef.Rows) DataSource.AddCustom("Material", (Language)r.idLang);
						}
						if (!b2)
						{
							foreach (MultiInfoSet.LangDefRow r in DataSource.LangDef.Rows) DataSource.AddCustom("MaterialLib", (Language)r.idLang);
						}

						// Each assignment has its own try, so a missing column or failed library
						// lookup leaves only that value unchanged.
						foreach (PartValRow r in PartVal.Rows)
						{
							try { r[strName] = r[strMaterial]; } catch (Exception e) { }
							try { r[strName2] = Materials.GetMaterialLibraryNameByMaterialName(Convert.ToString(r[strMaterial])); } catch (Exception e) { }
						}
						break;
				}
			}
		}

		//-------END Data Control----------
            
		//Sync: MultiInfo <-------> SingleLangEdit
        
		//to SingleLangEdit
		public void Rebind()
		{
			// Recreates the static cache if some instance disposed it, and reloads categories only
			// when they were loaded for another language.
			if (Categories == null) Categories = new CatDict();
			//load categories?
			if (Categories.LoadedLang != Lang)
			{
				// Blocks LoadCat during the reload.
				bLoading = true;
				Categories.Clear();
				Categories.DB_Load(Lang);
				bLoading = false;
			}

			// Clearing here makes the cascade below rebuild every table from scratch.
			Clear();
			if (Extending) ext.Clear();

			// HeaderChanged is not raised here because OnCategoryChanged raises it next, and that
			// call then rebuilds properties and part values.
			OnHeaderChanged(bRaise: false);
			OnCategoryChanged();

			//special cases
			if (Extending)
			{
				// Extension part names are stored per language in MultiInfo and copied back for
				// the current one.
				foreach (MultiInfoSet.ExtVarNamesRow exr in mi.ExtVarNames.Select("idLang=" + ((int)Lang).ToString()))
				{
					ext.PartNames.AddPartNamesRow(exr.strOrigFileName, exr.strOldPartName, exr.strNewPartNamePattern);
				}
			}
		}

		//responses

		public delegate void HeaderChangedEventHandler();
		public event HeaderChangedEventHandler HeaderChanged;
		private void OnHeaderChanged()
		{
			OnHeaderChanged(true);
		}
		/// <summary>
		/// Replaces the single header row with MultiInfo values; two columns stay empty here, and
		/// the category branch and spec come per language from OnCategoryChanged.
		/// </summary>
		private void OnHeaderChanged(bool bRaise)
		{
			Header.Clear();
			Header
				.AddHeaderRow(
					mi.rowHeader.partVersion,
					mi.rowHeader.partDate,
					mi.rowHeader.strCatalog,
					mi.rowHeader.strNorm,
					mi.rowHeader.guidCat,
					mi.rowHeader.strVNC,
					"",
					"",
					mi.rowHeader.strPreviewCode);

			// The extension header takes its pattern from the language row, or empty text when
			// that language has none.
			if (Extending)
			{
				ext.Header.Clear();
				ext.Header.AddHeaderRow(mi.rowHeader.guidCat, mi.rowHeader.partVersion, LangRow != null ? LangRow.extCommonPattern : "", mi.rowHeader.extGenFilenames);
			}

			if (bRaise) if (HeaderChanged != null) HeaderChanged(); //custom
		}

		/// <summary>
		/// Without a definition row for the language the category fields keep their old values;
		/// HeaderChanged is raised either way.
		/// </summary>
		private void OnCategoryChanged()
		{
			var lrow = mi.LangDef.FindByidLang((int)Lang);
			if (lrow != null)
			{
				rowHeader.strCatBranch = lrow.strCatName;
				rowHeader.strCatSpec = lrow.strCatSpec;

				if (Extending) extHeader.strCommonPattern = lrow.extCommonPattern;
			}

			if(HeaderChanged != null) HeaderChanged();

			// A category change always rebuilds properties and, through them, part values.
			OnPropsChanged();
		}

		public delegate void PropsChangedEventHandler();
		public event PropsChangedEventHandler PropsChanged;
		/// <summary>
		/// Rebuilds Props from every MultiInfo property, using the current language's name or empty
		/// text when there is none.
		/// </summary>
		private void OnPropsChanged()
		{
			Props.Clear();
			if (Extending)
			{
				ext.Props.Clear();
				ext.ExtPropVal.Clear();
			}

			foreach (MultiInfoSet.PropDefRow r in mi.PropDef)
			{
				string s = "";
				// Rows are added with empty names rather than skipped, so every property keeps its
				// column.
				MultiInfoSet.PropNamesRow pnr = mi.PropNames.FindByidPropidLang(r.idProp, (int)Lang);
				if (pnr != null) s = pnr.strName;
				Props.AddPropsRow(r.idProp, r.nPropClass, s, r.strVariable, r.strUnitClass, r.strUnit, 0, r.bOriginal);

				// Only properties with at least one extension value appear in the extension
				// tables; value ids missing from MultiInfo are skipped.
				if (Extending && r.extValCount > 0)
				{
					ExtPropSet.PropsRow extr = ext.Props.AddPropsRow(r.idProp, r.nPropClass, s, r.extValCount, r.extAddToPartName, r.strVariable, r.strUnitClass, r.strUnit);
					for (int i = 0; i < r.extValCount; i++)
					{
						MultiInfoSet.ExtPropValsRow epvr = mi.ExtPropVals.FindByidPropidVal(r.idProp, i);
						if (epvr != null) ext.ExtPropVal.AddExtPropValRow(extr, i, epvr.strValue, epvr.strNormCode);
					}
				}
			}

			if (PropsChanged != null) PropsChanged();

			// PartVal columns come from Props, so part values must be rebuilt after every property
			// change.
			OnVarsChanged(); //reset to default values when props change
		}

		/// <summary>
		/// CAD, file and custom properties get a localized suffix so they do not collide with a
		/// SMAP property of the same name; e.g. custom Length becomes Length plus the custom
		/// suffix.
		/// </summary>
		public static string GetPropColName(PropsRow pr)
		{
            switch ((PROP_CLASS)pr._nPropClass)
            {
                case PROP_CLASS.CAD:
                    return pr.strName + CAD_END;
                case PROP_CLASS.STANDARD:
                    return pr.strName + STD_END;
                case PROP_CLASS.CUSTOM:
					return pr.strName + CUSTOM_END;
				default:
                    return pr.strName;
            }
		}
		/// <summary>
		/// PartVal columns below this ordinal are the fixed part fields; each property adds a
		/// column from here on.
		/// </summary>
		public static int FIRST_PROP_COL = 5;

		/// <summary>
		/// Static initializers run once, so these suffixes use the localized text available when
		/// the class is first used.
		/// </summary>
		protected static string CAD_END = " (" + LocalLRS.GetStr("strCAD") + ")";
		protected static string STD_END = " (" + LocalLRS.GetStr("strFile") + ")";
		protected static string CUSTOM_END = " (" + LocalLRS.GetStr("strCustom") + ")";

		/// <summary>
		/// Inverse of GetPropColName by suffix; any unsuffixed name, SMAPVAR included, reports
		/// SMAP.
		/// </summary>
		public static PROP_CLASS GetPropClass(string strColName)
		{
			if (strColName.EndsWith(CAD_END)) return PROP_CLASS.CAD;
			if (strColName.EndsWith(STD_END)) return PROP_CLASS.STANDARD;
			if (strColName.EndsWith(CUSTOM_END)) return PROP_CLASS.CUSTOM; 
			return PROP_CLASS.SMAP;
		}

		public delegate void VarsChangedEventHandler();
		public event VarsChangedEventHandler VarsChanged;
		/// <summary>
		/// Drops all rows and property columns, then recreates one string column per property and
		/// one row per MultiInfo variant in the current language.
		/// </summary>
		private void OnVarsChanged()
		{
			PartVal.Clear();

			// Remove all custom columns (idx >= 5).
			for (int i = PartVal.Columns.Count - 1; i >= FIRST_PROP_COL; i--)
			{
				PartVal.Columns.RemoveAt(i);
			}
            
            // Add columns for custom props
            Props.DefaultView.Sort = "_nPropClass, _idProp";
            // Sorting by class then id fixes the column order; names that are already present are
            // not added again.
            foreach (DataRowView r in Props.DefaultView) {
                string strColName = GetPropColName((PropsRow) r.Row);
                if (!PartVal.Columns.Contains(strColName))
                    PartVal.Columns.Add(new DataColumn(strColName, typeof(string)));
            }
            
			//IPart catalog selector hack:
			string strNullIPCat = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaNoMapping", "#<bpaNoMapping>"];
			// Mapping modes get a placeholder row with id -1; WorkSheet fills its fixed fields
			// with the no-mapping text, the others leave them empty.
			switch (Mapping)
			{
				case InputMappingType.FamilyOfParts:
				    case InputMappingType.SwConfiguration:
					case InputMappingType.IPart:
					case InputMappingType.ContentCenter:
						PartVal.AddPartValRow(-1, "", "", "", "");
						break;
					case InputMappingType.WorkSheet:
						PartVal.AddPartValRow(-1, strNullIPCat, strNullIPCat, strNullIPCat, strNullIPCat);
						break;
				}
			// Every property cell of the placeholder row starts as the no-mapping text.
			if (Mapping > InputMappingType.None)
				for (int i = FIRST_PROP_COL; i <= PartVal.Columns.Count - 1; i++)
					PartVal.FindBy_idPart(-1)[i] = strNullIPCat;

			// Variants keep their MultiInfo id as _idPart, which UpdateVars uses to write edits
			// back.
			foreach (MultiInfoSet.VarDefRow vr in mi.VarDef)
			{
				//add part/row
				PartValRow pvr = PartVal.NewPartValRow();
				pvr._idPart = vr.idVar;
				pvr.strSourceFilePath = vr.strPath;
				pvr.strPriority = vr.strPriority;
				MultiInfoSet.VarNamesRow vnr = mi.VarNames.FindByidVaridLang(vr.idVar, (int)Lang);
				if (vnr != null)
				{
					pvr.strPartName = vnr.strName;
					pvr.strFileName = vnr.strFile;
				}
				// Without a name for this language, the file name is derived from the stored path.
				if (pvr.IsstrFileNameNull() || Strings.Len(pvr.strFileName) == 0) pvr.strFileName = FileServer.GetFileName(vr.strPath);

                foreach (PropsRow pr in Props)
				{
					MultiInfoSet.PropValsRow pvr2 = mi.PropVals.FindByidPropidVar(pr._idProp, vr.idVar);
					if (pvr2 != null) pvr[GetPropColName(pr)] = pvr2.strVal;
				}

                //part type
                if (Strings.Len(PartType) > 0)
                {
                    // A non-empty PartType overrides the PartType property of every row, whatever
                    // MultiInfo holds.
                    var pt = FindPropByName("PartType");
                    if (pt != null) pvr[GetPropColName(pt)] = PartType;
                }

                PartVal.AddPartValRow(pvr);
			}

			if (VarsChanged != null) VarsChanged();
		}

		//from SingleLangEdit

		public void Update()
		{
			// Writes back in the order header, properties, part values.
			UpdateHeader();
			UpdateProps();
			UpdateVars();
		}

		/// <summary>
		/// Copies header fields into MultiInfo; how the category is written depends on MyCat and
		/// NewCat.
		/// </summary>
		public void UpdateHeader()
		{
			mi.rowHeader.partVersion = rowHeader.partVersion;
			mi.rowHeader.partDate = rowHeader.partDate;
			mi.rowHeader.strCatalog = rowHeader.strCatalog;
			mi.rowHeader.strNorm = rowHeader.strNorm;
			mi.rowHeader.strVNC = rowHeader.strVNC;
			mi.rowHeader.strPreviewCode = rowHeader.strPreviewCode;

			// A changed category loses its GUID so that a new one is assigned.
			if (MyCat)
			{
				mi.rowHeader.guidCat = ""; //force new cat GUID

				// Language definition rows are created when missing, then given the local branch
				// and spec.
				if (NewCat)
				{
					foreach (Language l in mi.Langs)
					{
						MultiInfoSet.LangDefRow lrow = mi.LangDef.FindByidLang((int)l);
						if (lrow == null) lrow = mi.LangDef.AddLangDefRow((int)l, "", "", "");
						lrow.strCatName = rowHeader.strCatBranch;
						lrow.strCatSpec = rowHeader.strCatSpec;
					}
				}
				else
				{
					MultiInfoSet.LangDefRow lrow = mi.LangDef.FindByidLang((int)Lang);
					if (lrow == null) lrow = mi.LangDef.AddLangDefRow((int)Lang, "", "", "");
					lrow.strCatName = rowHeader.strCatBranch;
					lrow.strCatSpec = rowHeader.strCatSpec;
				}
			}
			else
			{
				// The existing category is kept; a missing language row is created with the local
				// names, an existing one is left unchanged.
				mi.rowHeader.guidCat = rowHeader.guidCat;
				if (mi.LangDef.FindByidLang((int)Lang) == null) mi.LangDef.AddLangDefRow((int)Lang, rowHeader.strCatBranch, rowHeader.strCatSpec, "");
			}

			// Assumes the current language has a definition row, which both branches above
			// provide.
			if (Extending)
			{
				mi.LangDef.FindByidLang((int)Lang).extCommonPattern = extHeader.strCommonPattern;
				mi.rowHeader.extGenFilenames = extHeader.bGenFilenames;
			}
		}

		/// <summary>
		/// Writes variable, unit and name changes of local properties to MultiInfo; with bNotSmap
		/// true only classes outside SMAP to SMAPVAR are written and no rebuild follows.
		/// </summary>
		public void UpdateProps(bool bNotSmap = false)
		{
			if (bLoading) return; //don't update when setting to smap
            
			foreach (PropsRow pr in Props)
			{
				MultiInfoSet.PropDefRow pdr = DataSource.PropDef.FindByidProp(pr._idProp);
				if (pdr != null)
				{
					// SMAPVAR is numerically at or above SMAP, so this range covers both SMAP
					// classes.
					if (!bNotSmap || pdr.nPropClass < (int)PROP_CLASS.SMAP || pdr.nPropClass > (int)PROP_CLASS.SMAPVAR)
					{
							//preserve variableness
							pdr.strVariable = pr.strVariable;
							// A non-empty variable makes the property SMAPVAR; clearing it turns
							// SMAPVAR back into SMAP.
							if (pdr.strVariable.Length > 0) pdr.nPropClass = (int)PROP_CLASS.SMAPVAR;
							else if (pdr.nPropClass == (int)PROP_CLASS.SMAPVAR) pdr.nPropClass = (int)PROP_CLASS.SMAP;

							pdr.strUnitClass = pr.strUnitClass;
							pdr.strUnit = pr.strUnit;

							// CAD and file property names are not written back; only their
							// variable and unit are.
							if (pr._nPropClass == (int)PROP_CLASS.CAD | pr._nPropClass == (int)PROP_CLASS.STANDARD) continue;

							//the properties with names assigned by customer 
							if (pr._nPropClass == (int)PROP_CLASS.CUSTOM)
							{

								// Custom names are the same in all languages, so the name is
								// written or created for each.
								foreach (Language l in DataSource.Langs)
								{
									MultiInfoSet.PropNamesRow pnr = DataSource.PropNames.FindByidPropidLang(pr._idProp, (int)l);
									if (pnr == null) pnr = DataSource.PropNames.AddPropNamesRow(pdr, DataSource.LangDef.FindByidLang((int)l), "");
									pnr.strName = pr.strName;
								}

							}
							else
							{
								//update multiinfo
								MultiInfoSet.PropNamesRow pnr = DataSource.PropNames.FindByidPropidLang(pr._idProp, (int)Lang);
								if (pnr == null) pnr = DataSource.PropNames.AddPropNamesRow(pdr, DataSource.LangDef.FindByidLang((int)Lang), "");
								pnr.strName = pr.strName;
							}
					}
				}
			}

			//extension
			if (Extending)
			{
				// Extension counts, flags and values are updated in place or added per value id.
				foreach (ExtPropSet.PropsRow r in ext.Props)
				{
					MultiInfoSet.PropDefRow p = DataSource.PropDef.FindByidProp(r._idProp);
					if (p != null)
					{
						p.extAddToPartName = r.bAddToPartName;
						p.extValCount = r.nExtValCount;

						for (int i = 0; i < r.nExtValCount; i++)
						{
							ExtPropSet.ExtPropValRow evr = ext.ExtPropVal.FindBy_idProp_idVal(r._idProp, i);
							if (evr != null)
							{
								MultiInfoSet.ExtPropValsRow epr = DataSource.ExtPropVals.FindByidPropidVal(r._idProp, i);
								if (epr != null)
								{
									epr.strValue = evr.strValue;
									epr.strNormCode = evr.strNormCode;
								}
								else DataSource.ExtPropVals.AddExtPropValsRow(p, i, evr.strValue, evr.strNormCode);
							}
						}
					}
				}
			}

			// The rebuild replaces Props, the extension tables and PartVal with MultiInfo's data.
			if (!bNotSmap) OnPropsChanged();
		}

		/// <summary>
		/// Writes every real part row back to its MultiInfo variant; the placeholder row with id -1
		/// is skipped.
		/// </summary>
		public void UpdateVars()
		{
			foreach (PartValRow pvr in PartVal)
			{
				if (pvr._idPart >= 0)
				{
					//var
					MultiInfoSet.VarDefRow vr = mi.VarDef.FindByidVar(pvr._idPart);
					// A stored path is filled only when empty: WorkSheet mapping uses the source
					// path, otherwise the file name.
					if (string.IsNullOrEmpty(vr.strPath))
					{
						if (Mapping == InputMappingType.WorkSheet && !pvr.IsstrSourceFilePathNull())
						{
							vr.strPath = pvr.strSourceFilePath;
						}
						else if (!pvr.IsstrFileNameNull())
						{
							vr.strPath = pvr.strFileName;
						}
					}
					if (!pvr.IsstrPriorityNull())
					{
						vr.strPriority = pvr.strPriority;
					}

					//varname
					MultiInfoSet.VarNamesRow vnr = mi.VarNames.FindByidVaridLang(vr.idVar, (int)Lang);
					if (vnr == null) vnr = mi.VarNames.AddVarNamesRow(vr, mi.LangDef.FindByidLang((int)Lang), "", "", "");
					if (!pvr.IsstrPartNameNull()) vnr.strName = pvr.strPartName;
					//varnames in all langs
					if (!pvr.IsstrFileNameNull())
						foreach (int l in Settings.SupportedLanguages)
						{
							// The file name is copied only to languages that already have a name
							// row; none are created.
							MultiInfoSet.VarNamesRow v = mi.VarNames.FindByidVaridLang(vr.idVar, l);
							if (v != null)
								v.strFile = pvr.strFileName;
						}

					//prop vals
					vr.strOutputPath = "";
					foreach (PropsRow r in Props)
					{
						// Null cells are skipped, so a cleared cell leaves the value already in
						// MultiInfo unchanged.
						if (r.strName.Length > 0 && !pvr.IsNull(GetPropColName(r)))
						{
							MultiInfoSet.PropValsRow pvvr = mi.PropVals.FindByidPropidVar(r._idProp, vr.idVar);
							if (pvvr == null) pvvr = mi.PropVals.AddPropValsRow(mi.PropDef.FindByidProp(r._idProp), mi.VarDef.FindByidVar(vr.idVar), "");
							pvvr.strVal = Convert.ToString(pvr[GetPropColName(r)]);
							
						}
					}
				}
			}

			//extension
			if (Extending)
			{
				// Extension part names are stored for the current language keyed by original file
				// name.
				foreach (ExtPropSet.PartNamesRow epnr in ext.PartNames)
				{
					MultiInfoSet.ExtVarNamesRow envr = mi.ExtVarNames.FindByidLangstrOrigFileName((int)Lang, epnr._strOrigFileName);
					if (envr == null) envr = mi.ExtVarNames.AddExtVarNamesRow(mi.LangDef.FindByidLang((int)Lang), epnr._strOrigFileName, "", "");
					envr.strOldPartName = epnr.strOldPartName;
					envr.strNewPartNamePattern = epnr.strNewPartNamePattern;
				}
			}
		}

		/// <summary>
		/// Builds one new-name pattern per source file from the common pattern; requires ext and
		/// SourceFiles to be set.
		/// </summary>
		public void GenerateExtPatterns(string strCommonPattern)
		{
			ext.PartNames.Clear();
			IList IL = SourceFiles.GetKeyList();
			for (int i = 0; i <= SourceFiles.Count - 1; i++)
			{
				string strOFN = IL[i].ToString();
				StdDocument doc = (StdDocument)SourceFiles[strOFN];

				//get orig name
				SMAPInfo si = new SMAPInfo();
				PropMan pm = new PropMan();
				try
				{
					// Identified documents are read from their source path, others from their key;
					// read errors are caught and ignored.
					if (doc.StatusID == STATUS.SMAP_IDENTIFIED)
					{
						string strTargetPath = FileServer.DownloadForRead(doc.SourceFP);
						si.Read(strTargetPath, true, false, false);
						pm.ReadFile(strTargetPath);
					}
					else
					{
						string strTargetPath = FileServer.DownloadForRead(strOFN);
						si.Read(strTargetPath, true, false, false);
						pm.ReadFile(strTargetPath);
					}
				}
				catch (Exception e) { }

				SingleStream ss = null;
				// For multi-stream files the document's variant selects the stream; any other
				// stream type throws.
				switch (si.nStreamType)
				{
					case STREAM_TYPE.SINGLE_STREAM:
						ss = si.ss;
						break;
					case STREAM_TYPE.MULTI:
						ss = si.ms[doc.iVariant];
						if (si.gs != null) Document.Extensions.AddPropsTo(si.gs, pm, doc.iVariant);
						break;
					default:
						throw (new InvalidSmapInfoException(strOFN));
				}

				//original part name
				string strPartName = "";
				// The current language's part name is preferred, otherwise a name from any
				// language.
				if (ss.HasLang(Lang)) strPartName = ss.LD(Lang).strPartName;
				else strPartName = Document.Extensions.strAnyPartName(ss);

				string strPattern = strCommonPattern;

				// The plain wildcard in brackets is replaced by the whole original name.
				strPattern = strPattern.Replace("[" + MultiInfo.OriginalPartnameWildcard + "]", strPartName);

                // Each bracketed wildcard with a range after # is replaced by that part of the
                // name; the loop stops at the first token it cannot parse, leaving later ones as
                // they are.
                while ( true ) {
                    int iStart = strPattern.IndexOf("[" + MultiInfo.OriginalPartnameWildcard);
                    if ( iStart < 0 ) break;
                    int iEnd = strPattern.IndexOf("]", iStart + 1);
                    if ( iEnd < 0 ) break;
                    
                    // The # must lie inside the brackets and the range must split into exactly two
                    // parts at a hyphen.
                    int iSeparator = strPattern.IndexOf("#", iStart + 1);
                    if (iSeparator < 0 | iSeparator > iEnd) break;
                    string[] astr = strPattern.Substring(iSeparator + 1, iEnd - iSeparator - 1).Split(new[] { '-' });
                    if (astr.Length != 2) break;
                    try
                    {
                        // The range is 1-based and inclusive: for name ABCDEFGH, #2-4 gives
                        // indexes 1 to 3, so BCD.
                        int iFrom = Convert.ToInt32(astr[0]) - 1;
                        int iTo = Convert.ToInt32(astr[1]) - 1;
                        if (iFrom < 0) iFrom = 0;
                        // The end is clamped to the name; an empty name gives end -1, so the full
                        // (empty) name is used.
                        if (iTo >= strPartName.Length) iTo = strPartName.Length - 1;
                        // A reversed range such as #5-2 inserts the whole name instead.
                        if (iTo >= iFrom)
                            strPattern = strPattern.Replace(strPattern.Substring(iStart, iEnd - iStart + 1), strPartName.Substring(iFrom, iTo - iFrom + 1));
                        else strPattern = strPattern.Replace(strPattern.Substring(iStart, iEnd - iStart + 1), strPartName);
                    }
                    catch (Exception ex)
                    {
						// A non-numeric range also inserts the whole name.
						strPattern = strPattern.Replace(strPattern.Substring(iStart, iEnd - iStart + 1), strPartName);
                    }
                }
                // Shortcuts are removed only from the stored old name, not from the pattern.
                ext.PartNames.AddPartNamesRow(strOFN, DefCharSet.RemoveShortcuts(strPartName), strPattern);
			}
		}

		/// <summary>
		/// Copies each row's part name into the property chosen by the settings; any exception
		/// leaves the values unchanged.
		/// </summary>
		public void SyncPartName()
		{
			try
			{
				PropsRow pr = null;
				switch (Settings.WritePartNameIn)
				{
					case Settings.EWritePartNameIn.SpecificStandard:
						if (Settings.WritePartNameInStandard > 0)
						{
							int nPropClass = 0;
							// Property ids here are the class value plus an offset: standard
							// number 3 is looked up as STANDARD + 3, larger numbers as CAD plus
							// their CAD id.
							if (Settings.WritePartNameInStandard <= General.CADPropsStartID)
							{
								nPropClass = (int) PROP_CLASS.STANDARD + Convert.ToInt32(Settings.WritePartNameInStandard);
							}
							else
							{
								nPropClass = (int) PROP_CLASS.CAD + (int) General.GetCADID(Settings.WritePartNameInStandard);
							}
							pr = Props.FindBy_idProp(nPropClass);
						}
						break;

					case Settings.EWritePartNameIn.Custom:
						// The custom property is created when missing and then looked up again for
						// its id.
						MultiInfoSet.PropDefRow r = DataSource.FindPropByName(Settings.WritePartNameInCustom, Lang, PROP_CLASS.CUSTOM);
						if (r == null) DataSource.AddCustom(Settings.WritePartNameInCustom, Lang);
						r = DataSource.FindPropByName(Settings.WritePartNameInCustom, Lang, PROP_CLASS.CUSTOM);
						if (r != null) pr = Props.FindBy_idProp(r.idProp);
						break;
				}
				if (pr != null)
				{
					// The target column includes the class suffix, so it is found through
					// GetPropColName.
					foreach (PartValRow pvr in PartVal.Rows) pvr[GetPropColName(pr)] = pvr["strPartName"];
				}
			}
			catch (Exception e)
			{
			}
		}
	}
}
