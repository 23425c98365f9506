/*
 * Keeps a ReportQuerySet that lists the properties available across a set of categories, together
 * with saved query terms and clauses, and builds a FilterTerm from them. Load goes through
 * LoadFromDB, which removes Prop rows whose ID is no longer offered by those categories and adds
 * the missing ones, with duplicates told apart by name, type, unit class, unit and custom unit.
 * LoadFromFile merges a saved set, moves its stored property IDs onto the current ones with
 * SynchronizeProps, then reloads and refreshes clause names, all between the begin and end load
 * events. CreateFilterTerm reads the first term and its used clauses. With HandleProjects set,
 * adding or removing a project triggers a reload.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.Document
{
	public class QueryReport_NEW : BaseReport
	{
		/// <summary>
		/// The set is created in the constructor and holds the Prop, Term and Clause tables that
		/// the rest of the class reads and writes.
		/// </summary>
		protected ReportQuerySet rqDS;
		protected string srcFName = "";
		
		public QueryReport_NEW() : base()
		{
			rqDS = new ReportQuerySet();
			InitDS();
		}
		
		#region "Properties"
		
		public ReportQuerySet DataSet { get { return rqDS; } }
		
		protected bool mHandleProjects = false;
		
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public bool HandleProjects
		{
			get { return mHandleProjects; }
			set
			{
				// Returning early on an unchanged value keeps the handlers from being subscribed
				// twice.
				if (value == mHandleProjects)
					return;
				if (value)
				{
					DBProj.ProjectAdded += DBProj_ProjectAdded;
					DBProj.ProjectRemoved += DBProj_ProjectRemoved;
				}
				else
				{
					DBProj.ProjectAdded -= DBProj_ProjectAdded;
					DBProj.ProjectRemoved -= DBProj_ProjectRemoved;
				}
				mHandleProjects = value;
			}
		}
		
		protected bool mHideInvisibleChars = false;
		[DefaultValue(false)]
		public bool HideInvisibleChars
		{
			get { return mHideInvisibleChars; }
			set { mHideInvisibleChars = value; }
		}
		
		/// <summary>
		/// m_DS changes only for a supported value. An unsupported value still goes to the base,
		/// and m_DS keeps its previous value.
		/// </summary>
		protected CatListID m_DS = null;
		[DefaultValue(typeof(CatListID), null)]
		public override I_Reportable_NEW DataSource
		{
			get { return m_DS; }
			set
			{
				if (this.IsDataSourceTypeSupported(value))
					m_DS = (CatListID)value;
				base.DataSource = value;
			}
		}

        #endregion

        protected void InitDS()
        {
            // The sort string is built from the typed column names, so it sorts by type first and
            // then by display name.
            rqDS.Prop.DefaultView.Sort = $"{rqDS.Prop.SMAP_TypeColumn.ColumnName},{rqDS.Prop.DisplayNameUnitColumn.ColumnName}";
        }

        protected override bool IsDataSourceTypeSupported(object Ds)
        {
            return Ds is CatListID;
        }

        protected override void Load()
        {
            LoadFromDB();
        }

        /// <summary>
        /// Every ID is negated first to mark all rows as unmatched, and rows that match a current
        /// definition get its positive ID back. Rows left negative are then removed by LoadFromDB
        /// unless propList holds that ID.
        /// </summary>
        protected void SynchronizeProps()
        {
            foreach (ReportQuerySet.PropRow pr in rqDS.Prop)
                pr.ID = -pr.ID;

            // Category-specific definitions are matched on all five keys, and a match shows the
            // name together with its unit.
            foreach (DictionaryEntry de in DBCache.CatProp)
            {
                SMAPPropDef pd = (SMAPPropDef)de.Value;
                ReportQuerySet.PropRow pr = rqDS.Prop.FindByNameSMAP_TypenUnitClassnUnitCustomUnit(pd.Name, (short)pd.SmapType,
                    (int)pd.UnitClass, (int)pd.Unit, GetPropCustomUnit(pd));

                if (pr != null)
                {
                    pr.ID = pd.ID;
                    pr.DisplayNameUnit = pd.NameWithUnit;
                }
            }

            // Types at STANDARD or above are matched with the unit class from GetPropUnitClass and
            // a unit of 1. A row matched in both loops keeps the values set here.
            foreach (DictionaryEntry de in DBCache.Properties)
            {
                PropDef pd = (PropDef)de.Value;
                if (pd.SmapType >= PROP_CLASS.STANDARD)
                {
                    ReportQuerySet.PropRow pr = rqDS.Prop.FindByNameSMAP_TypenUnitClassnUnitCustomUnit(pd.Name, (short)pd.SmapType,
                        (int)GetPropUnitClass(pd), 1, GetPropCustomUnit(pd));

                    if (pr != null)
                    {
                        pr.ID = pd.ID;
                        pr.DisplayNameUnit = pd.AliasName;
                    }
                }
            }
        }

        private void LoadFromDB()
        {
            CatListID catIDList;
            PropertyIDList propList;

            // The given list is expanded through getAllCats before its properties are collected.
            catIDList = DBCat.getAllCats(m_DS);

            propList = DBCat.getAllCatProps(catIDList, mHideInvisibleChars);
            // When the list contains -2, the properties of the unexpanded list are added as well.
            if (m_DS.Contains(-2))
                propList.AddFrom(DBCat.getAllCatProps(m_DS, mHideInvisibleChars));

            // The loop runs backwards so that removing a row does not shift rows that have not
            // been visited yet.
            for (int i = rqDS.Prop.Count - 1; i >= 0; i -= 1)
            {
                if (!propList.Contains(rqDS.Prop[i].ID))
                    rqDS.Prop.RemovePropRow(rqDS.Prop[i]);
            }

            foreach (int i_prop in (ArrayList)propList)
            {
                try
                {
                    PropDef pd = (PropDef)DBCache.Properties[i_prop];
                    // Missing definitions and memo properties never get a row.
                    if (pd == null || pd.SmapType == PROP_CLASS.PROP_MEMO)
                        continue;

                    // Below STANDARD there is one row per distinct name, type, unit class, unit
                    // and custom unit across all categories. For example, "Length" in mm in one
                    // category and in m in another gives two rows, while the same unit in both
                    // gives one row with the first category's ID.
                    if (pd.SmapType < PROP_CLASS.STANDARD)
                    {
                        foreach (int i_cat in catIDList)
                        {
                            SMAPPropDef pdef = (SMAPPropDef)DBCache.CatProp[i_cat, i_prop];
                            if (pdef != null)
                            {
                                string customUnit = GetPropCustomUnit(pdef);

                                if (mHideInvisibleChars && pdef.IsHidden)
                                    continue;

                                if (rqDS.Prop.FindByNameSMAP_TypenUnitClassnUnitCustomUnit(pdef.Name, (short)pdef.SmapType,
                                    (int)pdef.UnitClass, (int)pdef.Unit, customUnit) == null)
                                    rqDS.Prop.AddPropRow(pdef.ID, pdef.Name, (int)(short)pdef.SmapType,
                                        (int)pdef.UnitClass, (int)pdef.Unit, pdef.NameWithUnit, customUnit);
                            }
                        }
                    }
                    else
                    {
                        // Standard properties get a single row with a unit of 1, whatever
                        // categories use them.
                        UNIT_CLASS unitClass = GetPropUnitClass(pd);
                        string customUnit = GetPropCustomUnit(pd);

                        if (rqDS.Prop.FindByNameSMAP_TypenUnitClassnUnitCustomUnit(pd.Name, (short)pd.SmapType,
                            (int)unitClass, 1, customUnit) != null)
                            continue;
                        rqDS.Prop.AddPropRow(pd.ID, pd.Name, (int)(short)pd.SmapType, (int)unitClass, 1, pd.AliasName, customUnit);
                    }
                }
                catch (Exception)
                {
                    continue;
                }
            }
        }

        public static UNIT_CLASS GetPropUnitClass(I_Property prop)
        {
            // A unit class of 0 or less is treated as LENTEXT. For example, 0 gives LENTEXT and 5
            // stays 5.
            return prop.UnitClass <= 0 ? UNIT_CLASS.LENTEXT : prop.UnitClass;
        }

        public static string GetPropCustomUnit(I_SMAPProperty prop)
        {
            // Only UC_USER carries a custom unit text, and every other class gives "".
            return prop.UnitClass == UNIT_CLASS.UC_USER ? prop.CustomUnit : "";
        }

        public static string GetPropCustomUnit(I_Property prop)
        {
            return "";
        }

        [DefaultValue("")]
        public string SourceFileName
        {
            get { return srcFName; }
            set
            {
                // A null value is stored as "", so srcFName is never null after this setter.
                if (value == null)
                {
                    srcFName = "";
                    return;
                }
                srcFName = value;
            }
        }

        public void LoadFromFile()
        {
            // Any failure while building the path or loading is swallowed, and the current data
            // stays as it is.
            try
            {
                if (srcFName == null)
                    return;
                LoadFromFile(FileServer.BuildPath(FileServer.GetTempDirectory(), srcFName));
            }
            catch (Exception)
            {
                return;
            }
        }

        public void LoadFromFile(string filePath)
        {
            if (!FileServer.FileExists(filePath))
                return;

            ReportQuerySet rqsoldDS = new ReportQuerySet();
            // The file is read into a separate set first, and the schema in the file is ignored.
            FileServer.ReadXML(rqsoldDS, filePath, XmlReadMode.IgnoreSchema);

            OnBeginLoadData(new EventArgs());

            // This order matters. IDs must be remapped before LoadFromDB prunes rows whose ID it
            // does not know, and clause names are refreshed only once the IDs are final.
            rqDS.Clear();
            rqDS.Merge(rqsoldDS);
            SynchronizeProps();
            LoadFromDB();
            RefreshClauses();

            OnEndLoadData(new EventArgs());
        }

        public void SaveToFile()
        {
            if (srcFName == null)
                return;
            SaveToFile(FileServer.BuildPath(FileServer.GetTempDirectory(), srcFName));
        }

        public void SaveToFile(string filePath)
        {
            // The set is written without a schema, which matches the IgnoreSchema read in
            // LoadFromFile.
            FileServer.WriteXML(rqDS, filePath, XmlWriteMode.IgnoreSchema);
        }

        #region "Filter stuff"

        public FilterTerm CreateFilterTerm(bool useEmptySubst)
        {
            // With no term row the result is null, not an empty filter.
            if (rqDS.Term.Count == 0)
                return null;

            FilterTerm filt = null;
            ReportQuerySet.TermRow term = rqDS.Term[0];
            // The list is cloned so that removing the -1 and -2 entries does not change m_DS.
            CatListID catList = (CatListID)m_DS.Clone();

            if (catList.Contains(-1))
                catList.Remove(-1);
            if (catList.Contains(-2))
                catList.Remove(-2);

            // The term's CNF flag decides whether a CNF or a DNF filter is built.
            if (term.CNF)
                filt = new CNFFilterTerm(catList);
            else
                filt = new DNFFilterTerm(catList);
            filt.ExcludeInvisibleChars = mHideInvisibleChars;

            foreach (ReportQuerySet.ClauseRow clause in term.GetClauseRows())
            {
                if (!clause.Use)
                    continue;

                int id_prop = clause.PropRow.ID;
                VAL_FORMAT valFormat = 0;
                // The stored text is turned into a value using the property's unit class and unit,
                // and valFormat receives the detected format.
                object val = UnitMan.ValueFromStringAndUnit(clause.StrVal, (UNIT_CLASS)clause.PropRow.nUnitClass,
                    (UNIT)(short)clause.PropRow.nUnit, ref valFormat);

                // DateTime values are passed to the filter as UTC file time.
                if (val.GetType() == typeof(DateTime))
                    val = Convert.ToDateTime(val).ToFileTimeUtc();

                Comparation comp = ComparationClass.FromString(clause.Comparator);
                filt.Add(new FilterClauseID(id_prop, (PROP_CLASS)(short)clause.PropRow.SMAP_Type, comp, val));

                // A property compared with C_EMPTY is recorded once in EmptyPropList, however many
                // clauses use it.
                if (comp == Comparation.C_EMPTY && !filt.EmptyPropList.Contains(id_prop))
                    filt.EmptyPropList.Add(id_prop);
            }

            // When asked for a substitute and no clause was used, a single file-name clause using
            // NCONTAINED with "*" is added so the filter is not empty.
            if (useEmptySubst && filt.Count == 0)
                filt.Add(new FilterClauseID(General.GetFilenameID(), PROP_CLASS.PROP_FILE_NAME, Comparation.NCONTAINED, "*"));

            return filt;
        }

        #endregion

        #region "Refresh capability stuff"

        protected void RefreshClauses()
        {
            // Display names come from the alias of the current property definition, so this must
            // run after the IDs are remapped.
            foreach (ReportQuerySet.ClauseRow clause in rqDS.Clause)
                clause.DisplayName = ((PropDef)DBCache.Properties[clause.PropRow.ID]).AliasName;
        }

        private void DBProj_ProjectAdded(object sender, EventArgs e)
        {
            // Any project change reloads the whole property list from the database.
            Load();
        }

        private void DBProj_ProjectRemoved(int id_prj)
        {
            Load();
        }

        #endregion

    }
}
