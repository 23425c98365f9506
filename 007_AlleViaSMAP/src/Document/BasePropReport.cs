/*
 * Builds report table columns from a list of property IDs. Each property gets a string display
 * column, plus companion columns named with the prefixes below: numeric values, a second value, an
 * is-numeric flag, and the text without units. Pfilter holds the property IDs. It is refilled from
 * the attached PropertyStorage, narrowed to the IDs of PropertyFilterCategory's categories when
 * one is set, and refilled again whenever the storage signals an order or data change. A data
 * change also rebinds the report once a DataSource exists. Between BeginInit and EndInit these
 * refills are deferred and run once at EndInit. Derived reports call SetPropCols to create the
 * columns and use the static name helpers to address them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing.Design;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{
    public abstract class BasePropReport : TableReport_NEW
    {
        private bool _DisplayUnits;
        /// <summary>
        /// Created lazily by Pfilter. Use the property rather than the field so the ListChange
        /// handler is attached.
        /// </summary>
        protected PropertyIDList mPropF;
        /// <summary>
        /// Set by onRepFilterChanged whenever a filter list raises ListChange. Nothing in this
        /// class resets it.
        /// </summary>
        protected bool bFilterChanged;
        protected bool mHideInvisibleChars;
        /// <summary>
        /// Holds -1 until a property ID is assigned through SortPropID.
        /// </summary>
        private int _SortCol = -1;

        private bool _displayalias = true;
        /// <summary>
        /// Prefix of the column that holds the value without its unit, e.g. property 42 gives
        /// "UN_42".
        /// </summary>
        protected const string COLUMN_NO_UNIT_PREF = "UN_";
        /// <summary>
        /// Prefix of the boolean column that tells whether a unit was shown, e.g. property 42 gives
        /// "NUM_42".
        /// </summary>
        protected const string COLUMN_IS_NUM_PREF = "NUM_";

        /// <summary>
        /// Records that SetPropFilter was requested while initialization was in progress, so
        /// EndInit can replay it.
        /// </summary>
        protected bool mPendigPropStorageInit;
        /// <summary>
        /// True only between BeginInit and EndInit. While it is set, SetPropFilter does nothing but
        /// mark the request as pending.
        /// </summary>
        protected bool mIsPropStorageInit;

        /// <summary>
        /// Backing field of propStorage. Its setter moves the event subscriptions whenever this
        /// field changes.
        /// </summary>
        private PropertyStorage withEventsField_propStorage;

        /// <summary>
        /// Column with porperty ID hat is used for sorting
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int SortPropID
        {
            get { return _SortCol; }
            set { _SortCol = value; }
        }

        [DefaultValue(typeof(bool), "False")]
        [Description("Zobrazovat jednotky u merkmalu, ano ci ne?")]
        [Category("SMAP")]
        public bool DisplayUnits
        {
            get { return _DisplayUnits; }
            set { _DisplayUnits = value; }
        }

        [DefaultValue(typeof(bool), "True")]
        [Description("Zobrazit v reportu misto jmena property alias (pokud existuje)")]
        [Category("SMAP")]
        public bool DisplayAlias
        {
            get { return _displayalias; }
            set { _displayalias = value; }
        }

        /// <summary>
        /// Handler attached to ListChange of Pfilter, and also of DAfilter in DocGroupReport. It
        /// only raises the flag and rebuilds nothing.
        /// </summary>
        public void onRepFilterChanged()
        {
            bFilterChanged = true;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public PropertyIDList Pfilter
        {
            get
            {
                // The list is created and subscribed once. Later calls return the same instance,
                // so the getter never returns null.
                if (mPropF == null)
                {
                    mPropF = new PropertyIDList();
                    mPropF.ListChange += onRepFilterChanged;
                }

                return mPropF;
            }
        }
        // ED 21.2.07 Zobrazovani riadku miesto invisiblechar do reportu DocGroup
        [DefaultValue(false)]
        public bool HideInvisibleChars
        {
            get { return mHideInvisibleChars; }
            set { mHideInvisibleChars = value; }
        }

        #region Pomocne metody
        protected BasePropReport() : base()
        {
        }
        #endregion

        #region Metody pro nazvy sloupcu

        /// <summary>
        /// Vraci string nazvu sloupce ktery je zobrazovan
        /// </summary>
        /// <param name="propID"></param>
        /// <returns></returns>
        /// <remarks>Statická metoda</remarks>
        public static string GetDisplayColName(int propID)
        {
            return GetDisplayColName(propID.ToString());
        }

        public static string GetNoUnitColName(string colName)
        {
            // E.g. "42" gives "UN_42".
            return COLUMN_NO_UNIT_PREF + colName;
        }

        public static string GetNoUnitColName(int propID)
        {
            return GetNoUnitColName(propID.ToString());
        }

        public static string GetNum0ColName(int propID)
        {
            return GetNum0ColName(propID.ToString());
        }

        public static string GetNum1ColName(int propID)
        {
            return GetNum1ColName(propID.ToString());
        }

        public static string GetIsNumColName(string colName)
        {
            return COLUMN_IS_NUM_PREF + colName;
        }

        public static string GetIsNumColName(int propID)
        {
            return GetIsNumColName(propID.ToString());
        }
        #endregion

        #region Metody pro sloupce
        public DataColumn DataDisplayColumn(int propID)
        {
            return DataDisplayColumn(Conversions.ToString(propID));
        }

        public DataColumn DataNoUnitColumn(int propID)
        {
            // Looks up the companion column by its prefixed name in htColsByName, e.g. 42 looks up
            // "UN_42".
            return (DataColumn)htColsByName[GetNoUnitColName(propID)];
        }

        public DataColumn DataNum0Column(int propID)
        {
            return DataNum0Column(Conversions.ToString(propID));
        }

        public DataColumn DataNum1Column(int propID)
        {
            return DataNum1Column(Conversions.ToString(propID));
        }

        public DataColumn DataIsNumColumn(int propID)
        {
            return (DataColumn)htColsByName[GetIsNumColName(propID)];
        }

        /// <summary>
        /// Property display columns are named by the bare decimal ID, so parsing the name tells
        /// them apart from fixed and prefixed columns. E.g. "42" gives 42, while "UN_42" or
        /// "DOC_NAME" give -1. A name such as "-5" parses to -5, so callers test for a value above
        /// zero.
        /// </summary>
        public static int GetPropID(string colName)
        {
            try
            {
                if (int.TryParse(colName, out int val))
                    return val;

                return -1;
            }
            catch (Exception)
            {
                return -1;
            }
        }


        public static int GetPropID(DataColumn col)
        {
            // col must not be null, because its ColumnName is read directly.
            return GetPropID(col.ColumnName);
        }
        #endregion

        #region Metody Contains
        public bool ContainsProp(int propID)
        {
            return ContainsCol(propID.ToString());
        }

        public bool IsSortDouble(int propID)
        {
            return IsSortDouble(propID.ToString());
        }

        public bool IsSortInterval(int propID)
        {
            return IsSortInterval(propID.ToString());
        }
        #endregion

        #region Odstranovani sloupcu
        /// <summary>
        /// After the base removes its own companions, this also drops the "UN_" and "NUM_" columns
        /// if they exist. That way, removing a property leaves no companion columns behind.
        /// </summary>
        protected override void RemoveSpecCols(string colName)
        {
            base.RemoveSpecCols(colName);

            if (ContainsCol(GetNoUnitColName(colName)))
                RemoveCol(GetNoUnitColName(colName));

            if (ContainsCol(GetIsNumColName(colName)))
                RemoveCol(GetIsNumColName(colName));
        }

        protected void RemoveSpecCols(int propID)
        {
            RemoveSpecCols(Conversions.ToString(propID));
        }
        #endregion

        #region Nastaveni/Zmena filtru
        /// <summary>
        /// The setter unsubscribes from the previous storage before replacing it. This stops the
        /// old storage's events from still triggering filter rebuilds here. Assigning null simply
        /// detaches.
        /// </summary>
        protected PropertyStorage propStorage
        {
            get
            {
                return withEventsField_propStorage;
            }

            set
            {
                if (withEventsField_propStorage != null)
                {
                    withEventsField_propStorage.PropertyOrderChanged -= propStorage_PropertyOrderChanged;
                    withEventsField_propStorage.DataChange -= propStorage_DataChange;
                }

                withEventsField_propStorage = value;
                if (withEventsField_propStorage != null)
                {
                    withEventsField_propStorage.PropertyOrderChanged += propStorage_PropertyOrderChanged;
                    withEventsField_propStorage.DataChange += propStorage_DataChange;
                }
            }
        }

        [Category("SMAP")]
        [DefaultValue(typeof(PropertyStorage), null)]
        public PropertyStorage PropertyStorage
        {
            get { return propStorage; }
            // Assigning the storage rebuilds the filter at once, or at EndInit if initialization
            // is in progress.
            set { propStorage = value; SetPropFilter(); }
        }

        [Category("SMAP")]
        [DefaultValue(typeof(I_CategoryBase), null)]
        public I_CategoryBase PropertyFilterCategory
        {
            get { return propFilterCat; }
            // Changing the category restricts which properties the storage returns, so the filter
            // is rebuilt the same way.
            set { propFilterCat = value; SetPropFilter(); }
        }

        protected I_CategoryBase propFilterCat;

        public void RefreshPropStorageFilter()
        {
            // Without a storage the filter is left as it is, not cleared.
            if (propStorage is null)
                return;
            Pfilter.Clear();
            int[] catID;
            // A null ID array is passed when no category is set.
            if (PropertyFilterCategory is object)
                catID = PropertyFilterCategory.Categories.Select(cat => cat.ID).ToArray();
            else
                catID = null;
            Pfilter.AddFrom(propStorage.GetPropList(catID));
        }

        protected virtual void SetPropFilter()
        {
            // Outside initialization, this resets the pending flag to false and rebuilds
            // immediately. Inside it, the flag becomes true and the rebuild waits for EndInit.
            mPendigPropStorageInit = mIsPropStorageInit;
            if (mIsPropStorageInit)
                return;
            RefreshPropStorageFilter();
        }

        private void propStorage_PropertyOrderChanged(object sender, PropertyStorage.PropertyOrderEventArgs e)
        {
            SetPropFilter();
        }

        private void propStorage_DataChange(object sender, EventArgs e)
        {
            SetPropFilter();
            // The filter is refreshed first so that Rebind builds its columns from the new
            // property list.
            if (DataSource is object)
                Rebind();
        }
        #endregion

        #region Nastaveni sloupecu

        // ED 1.12.09 Pridan parametr sp co je seznam ignorovanych propID. Nejsou zarazovany jako nove sloupce.
        protected virtual void SetPropCols(PropertyIDList inner_pfilter, bool units, List<int> ignoredColumnIDs)
        {
            DataColumn col = default;
            DataColumn col0 = default;
            DataColumn colu = default;
            foreach (int propID in (ArrayList)inner_pfilter)
            {
                // ED 1.12.09 Nepocitaji se ignorovane sloupce
                try
                {
                    I_Property P = DBCache.Properties[propID];
                    if (P is object)
                    {
                        if (ignoredColumnIDs.Contains(P.ID))
                            continue;

                        // Propertis mote existovat mj. i kdyz filtr prazdny
                        col = AddCol(GetDisplayColName(propID), typeof(string));
                        // An empty default makes rows without a value show "" instead of DBNull.
                        col.DefaultValue = "";

                        // Nastaveni zobrazovaneho nazvu merkmalu. Pokud je definovan alias, je pouzit.
                        QSearchProp A = Settings.QuickSearchInfo.Aliases[P.GUIDProp];
                        // The alias replaces the property name only when an alias exists and
                        // DisplayAlias is on.
                        if (A is object & DisplayAlias)
                        {
                            col.Caption = A.AliasName;
                        }
                        else
                        {
                            col.Caption = P.Name;
                        }

                        // Numeric properties get a double Num0 column and a "NUM_" flag defaulting
                        // to false. PC_DOUBLE also gets a Num1 column for the second value, and
                        // with units on a "UN_" string column is added.
                        if (IsNumericProp(P))
                        {
                            col0 = AddCol(GetNum0ColName(propID), typeof(double));
                            AddCol(GetIsNumColName(propID), typeof(bool)).DefaultValue = false;
                            if (IsIntervalProp(P))
                            {
                                col0 = AddCol(GetNum1ColName(propID), typeof(double));
                            }

                            if (units)
                            {
                                // Neslo by predelavat na string kdyz default doubel columny nefunguji spravne
                                colu = AddCol(GetNoUnitColName(propID), typeof(string));
                            }
                        }
                        // Enum Nesmi mit decimalni cast
                        else if (P.SmapType == PROP_CLASS.COMBO || P.SmapType == PROP_CLASS.PROP_CLASS_AUTODIST || P.SmapType == PROP_CLASS.PROP_CLASS_AUTOINT)
                        {
                            if (P.UnitClass == UNIT_CLASS.UNIT_CLASS_ENUM)
                            {
                                col0 = AddCol(GetNum0ColName(propID), typeof(long));
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                }
            }
        }
        #endregion
        #region PropertyType




        /// <summary>
        /// HEX, DOUBLE and INTEGER always count as numeric. AUTOINT and AUTODIST count only when
        /// their unit class is uccNone, so AUTOINT with UNIT_CLASS_ENUM gives false.
        /// </summary>
        public static bool IsNumericProp(I_Property P)
        {
            return P.SmapType == PROP_CLASS.PC_DOUBLE || P.SmapType == PROP_CLASS.PC_INTEGER || P.SmapType == PROP_CLASS.PROP_CLASS_HEX || ((P.SmapType == PROP_CLASS.PROP_CLASS_AUTOINT | P.SmapType == PROP_CLASS.PROP_CLASS_AUTODIST) && P.UnitClass == UNIT_CLASS.uccNone);
        }

        public static bool IsIntervalProp(I_Property P)
        {
            return P.SmapType == PROP_CLASS.PC_DOUBLE;
        }
        #endregion

        #region Asynchronni nastaveni sloupcu

        public override void BeginInit()
        {
            base.BeginInit();
            // The pending flag is cleared so only requests made during this initialization are
            // replayed.
            mPendigPropStorageInit = false;
            mIsPropStorageInit = true;
        }

        public override void EndInit()
        {
            // The in-progress flag must be cleared before the replay, otherwise SetPropFilter
            // would just defer again. base.EndInit runs after the filter is rebuilt.
            mIsPropStorageInit = false;
            if (mPendigPropStorageInit)
                SetPropFilter();
            base.EndInit();
        }
        #endregion

    }
}
