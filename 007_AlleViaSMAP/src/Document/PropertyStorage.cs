/*
 * Keeps a table of properties mirrored from DBCache.Properties, with each property's visibility
 * and display order, and saves it as XML in a file in the temp directory. Load reads that file. If
 * reading fails, it rebuilds the table from the cache and the quick-search settings, then
 * reconciles it with the cache. Later cache data changes trigger the same reconciliation.
 * GetPropList returns visible property IDs in display order, filtered by category. ChangeOrder
 * moves one property within that order. The Prop table is exposed as report data, and DataChange
 * is raised after changes are accepted.
 */
using System;
using System.Collections.Specialized;
using System.Data;
using System.ComponentModel;
using System.Linq;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Document
{


    public class PropertyStorage : PropertyStorageSet, I_Reportable_NEW
    {

        public delegate void PropertyOrderChangedEventHandler(object sender, PropertyOrderEventArgs e);
        public delegate void EditRequestEventHandler();

        public event PropertyOrderChangedEventHandler PropertyOrderChanged;

        public const string SOURCE_RESULT = "Result.str";
        public const string SOURCE_PROPERTIES = "Properties.str";

        /// <summary>
        /// Sorted by the Order column, so GetPropList returns IDs in display order.
        /// </summary>
        protected DataView orderView;
        protected bool useQSC;

        protected string srcName = SOURCE_RESULT;
        protected string srcPath = FileServer.BuildPath(FileServer.GetTempDirectory(), SOURCE_RESULT);
        /// <summary>
        /// The quick-search collection used by LoadSettings and SynchronizeSettings. UseSetting
        /// replaces it.
        /// </summary>
        protected QSearchCollection qsc = Settings.QuickSearchInfo.Result;

        public enum UseSettingEnum : int
        {
            None,
            Rows,
            Columns
        }

        protected UseSettingEnum mSetting = UseSettingEnum.Columns;

        public PropertyStorage()
        {
            // The default view lists only properties whose SMAP type is at least ObjectCommon,
            // sorted by type and then by display name.
            Prop.DefaultView.Sort = String.Format("{0},{1}", Prop.SMAPTypeColumn.ColumnName, Prop.DisplayNameColumn.ColumnName);
            Prop.DefaultView.RowFilter = String.Format("{0}>={1}", Prop.SMAPTypeColumn.ColumnName, Convert.ToInt32(AlleVia.Common.Streams.PROP_CLASS.ObjectCommon));
            orderView = new DataView(Prop);
            orderView.Sort = Prop.OrderColumn.ColumnName;
            // Keeps the table in step with the cache. The handler is detached in Dispose.
            DBCache.Properties.DataChange += new EventHandler(DBCache_DataChanged);
        }

        /// <summary>
        /// The default catID of -2 means no category filter. Object-common types pass for any
        /// category.
        /// </summary>
        public AlleVia.SMAP.Base.PropertyIDList GetPropList(int catID = -2)
        {
            AlleVia.SMAP.Base.PropertyIDList ret = new AlleVia.SMAP.Base.PropertyIDList();
            foreach (DataRowView dv in orderView)
            {
                PropRow row = (PropRow)dv.Row;
                if (row.Visible && IsCatProp(catID, row))
                {
                    ret.Add(row.ID_Prop);
                }
            }
            return ret;
        }

        public AlleVia.SMAP.Base.PropertyIDList GetPropList(int[] catIDs)
        {
            AlleVia.SMAP.Base.PropertyIDList ret = new AlleVia.SMAP.Base.PropertyIDList();
            foreach (DataRowView dv in orderView)
            {
                PropRow rowProp = (PropRow)dv.Row;
                if (rowProp.Visible)
                {
                    // A null array disables the category filter. Otherwise a property is included
                    // when any listed category accepts it.
                    if (catIDs == null || catIDs.Any(catID => IsCatProp(catID, rowProp)))
                    {
                        ret.Add(rowProp.ID_Prop);
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Moves a property to another property's position and shifts the rows in between by one.
        /// Example: with orders 1 to 5, moving order 2 to where order 4 is gives shiftDir 1. Orders
        /// 3 and 4 become 2 and 3, and the moved row takes 4. Moving in the other direction shifts
        /// the rows up instead. Equal orders shift nothing.
        /// </summary>
        public void ChangeOrder(int whatPropID, int wherePropID)
        {
            PropRow whatProp = null;
            PropRow whereProp = null;
            int whatOrder, whereOrder, shiftDir;

            foreach (PropRow prop in Prop)
            {
                if (prop.ID_Prop == whatPropID)
                    whatProp = prop;
                if (prop.ID_Prop == wherePropID)
                    whereProp = prop;
            }
            // If either ID is not found, nothing changes and no event is raised.
            if (whatProp == null | whereProp == null)
                return;
            whatOrder = whatProp.Order;
            whereOrder = whereProp.Order;
            shiftDir = whereOrder.CompareTo(whatOrder); //-1,0,1
            foreach (PropRow prop in Prop)
            {
                if (prop.Order.CompareTo(whatOrder) == shiftDir)
                    if (!(prop.Order.CompareTo(whereOrder) == shiftDir))
                        prop.Order -= shiftDir;
            }
            whatProp.Order = whereOrder;

            if (PropertyOrderChanged != null)
                PropertyOrderChanged(this, new PropertyOrderEventArgs(whatPropID));
        }

        /// <summary>
        /// Returns null when the cache does not know the ID. Otherwise the row is looked up by the
        /// same key RowKey builds.
        /// </summary>
        public PropRow GetPropRow(int propID)
        {
            if (!DBCache.Properties.Contains(propID))
                return null;
            return Prop.FindByGUID(RowKey(DBCache.Properties[propID]));
        }

        /// <summary>
        /// Write errors are not thrown. They are added to ErrFileList as "'path': message", or
        /// dropped when no list is given.
        /// </summary>
        public void Store(StringCollection ErrFileList = null)
        {
            try
            {
                FileServer.WriteXML(this, srcPath, XmlWriteMode.IgnoreSchema);
            }
            catch (Exception E)
            {
                if (ErrFileList != null)
                    ErrFileList.Add(String.Format("'{0}': {1}", srcPath, E.Message));
            }
        }

        /// <summary>
        /// A failed read is reported only when the file exists, and the partly read data is cleared
        /// again. In both cases defaults are rebuilt: lower-type properties from the cache, then
        /// the quick-search properties, each made visible. SynchronizeDB(true) then reconciles the
        /// result either way.
        /// </summary>
        public void Load(StringCollection ErrFileList = null)
        {
            Clear();
            try
            {
                FileServer.ReadXML(this, srcPath, XmlReadMode.IgnoreSchema);
            }
            catch (Exception E)
            {
                if (FileServer.FileExists(srcPath))
                {
                    Clear();
                    if (ErrFileList != null)
                        ErrFileList.Add(String.Format("'{0}': {1}", srcPath, E.Message));
                }

                LoadFromDB();
                LoadSettings();
            }

            SynchronizeDB(true);
        }

        protected void LoadSettings()
        {
            if (qsc == null) return;
            foreach (QSearchProp prop in qsc)
            {
                AddPropRow((PropDef)DBCache.Properties[prop.GUIDProp], true);
            }
        }

        protected void SynchronizeSettings()
        {
            // Runs only when useQSC is set. Properties below ObjectCommon stay visible, and any
            // other property is visible only if the quick-search collection lists its GUID.
            if (qsc == null || !useQSC) return;
            foreach (PropRow prop in Prop)
            {
                QSearchProp p = qsc[prop.GUID];
                prop.Visible = (((short)prop.SMAPType < (short)AlleVia.Common.Streams.PROP_CLASS.ObjectCommon) | (p != null));
            }
            LoadSettings();
        }

        protected void LoadFromDB()
        {
            foreach (PropDef p in ((System.Collections.ICollection)DBCache.Properties.Data))
            {
                if (((short)p.SmapType < (short)AlleVia.Common.Streams.PROP_CLASS.ObjectCommon))
                    AddPropRow(p);
            }
        }

        public void SynchronizeDB()
        {
            SynchronizeDB(false);
        }

        /// <summary>
        /// Uses sign marking: every row's ID is negated first. Rows matched to a cache property by
        /// key get the positive ID and the current alias back. Example: row 7 becomes -7; it
        /// returns to 7 if the property still exists, and it is removed if not.
        /// </summary>
        protected void SynchronizeDB(bool withSettings)
        {
            foreach (PropRow tmpRowProp in Prop)
                tmpRowProp.ID_Prop = -tmpRowProp.ID_Prop;

            foreach (PropDef p in ((System.Collections.ICollection)DBCache.Properties.Data))
            {
                PropRow tmpRowProp = Prop.FindByGUID(RowKey(p));
                if (tmpRowProp == null)
                    AddPropRow(p);
                else
                {
                    tmpRowProp.ID_Prop = p.ID;
                    tmpRowProp.DisplayName = p.AliasName;
                }
            }
            var i = Prop.Count - 1;
            // The loop runs backwards so that removing a row does not skip the next one. Rows with
            // ID 0 are removed too.
            for (i = Prop.Count - 1; i >= 0; i += -1)
            {
                PropRow tmpRowProp = Prop[i];
                if (tmpRowProp.ID_Prop <= 0)
                {
                    Prop.RemovePropRow(tmpRowProp);
                }
            }
            if (withSettings)
                SynchronizeSettings();

            // Any exception from AcceptChanges is ignored. When it succeeds, it also raises
            // DataChange.
            try
            {
                AcceptChanges();
            }
            catch (Exception)
            {
            }
        }

        protected void AddPropRow(PropDef p)
        {
            if ((p == null))
                return;
            // A row is visible by default only when the property's type is below ObjectCommon.
            AddPropRow(p, ((short)p.SmapType < (short)AlleVia.Common.Streams.PROP_CLASS.ObjectCommon));
        }

        public void AddPropRow(PropDef p, bool visible)
        {
            if (p == null) return;
            try
            {
                // New rows start with order -1. Any exception from the add is swallowed.
                Prop.AddPropRow(p.ID, (int)p.SmapType, RowKey(p), visible, p.AliasName, -1);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// A row is found by the property's GUID; the file properties (standard, CAD, virtual,
        /// custom) have none, so theirs is their ID.
        /// </summary>
        private static string RowKey(I_Property p)
        {
            return GeneralBase.IsEmptyGuid(p.GUIDProp) ? p.ID.ToString() : p.GUIDProp;
        }

        [DefaultValue(SOURCE_RESULT)]
        public string SourceFileName
        {
            get
            {
                return srcName;
            }
            // A null name becomes empty. The path is rebuilt at once, so the next Store or Load
            // uses the new file.
            set
            {
                if (value == null)
                    srcName = "";
                else
                    srcName = value;
                srcPath = FileServer.BuildPath(FileServer.GetTempDirectory(), srcName);
            }
        }

        [DefaultValue(UseSettingEnum.Columns)]
        public UseSettingEnum UseSetting
        {
            get
            {
                return mSetting;
            }
            // Rows selects the view collection and Columns selects the result collection. None
            // clears the collection, so LoadSettings and SynchronizeSettings do nothing.
            set
            {
                if (mSetting == value) return;
                mSetting = value;
                switch (value)
                {
                    case UseSettingEnum.Rows:
                        qsc = Settings.QuickSearchInfo.View;
                        useQSC = !Settings.AllowUserChangeProperties;
                        break;
                    case UseSettingEnum.Columns:
                        qsc = Settings.QuickSearchInfo.Result;
                        useQSC = !Settings.AllowUserChangeDisplayResult;
                        break;
                    default:
                        qsc = null;
                        useQSC = false;
                        break;
                }
                useQSC = false;
            }
        }

        [Browsable(false)]
        public bool AllowChangePropsToView
        {
            get
            {
                return !useQSC;
            }
        }

        public class PropertyOrderEventArgs : EventArgs
        {

            protected int propID;

            public PropertyOrderEventArgs(int propID)
            {
                this.propID = propID;
            }

            public int ID
            {
                get
                {
                    return propID;
                }

            }
        }

        protected override void Dispose(bool disposing)
        {
            DBCache.Properties.DataChange -= new EventHandler(DBCache_DataChanged);
            base.Dispose(disposing);
        }

        /// <summary>
        /// Types at or above ObjectCommon always pass, and -2 passes everything. A positive
        /// category needs a category-property link in the cache. Any other value, such as 0 or -1,
        /// rejects the lower types.
        /// </summary>
        private static bool IsCatProp(int catID, PropRow rowProp)
        {
            if (rowProp.SMAPType >= (int)AlleVia.Common.Streams.PROP_CLASS.ObjectCommon)
            {
                return true;
            }
            if (catID == -2)
            {
                return true;
            }
            if (catID > 0 && DBCache.CatProp.Contains(catID, rowProp.ID_Prop))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Reconciles with the cache without reapplying quick-search settings.
        /// </summary>
        private void DBCache_DataChanged(object sender, EventArgs e)
        {
            this.SynchronizeDB();
        }

        #region I_Reportable_NEW Members

        public object Data
        {
            get { return Prop; }
        }

        public event EventHandler DataChange;

        /// <summary>
        /// Hides the base method rather than overriding it, so DataChange is raised only when the
        /// method is called through this type.
        /// </summary>
        public new void AcceptChanges()
        {
            base.AcceptChanges();
            if (DataChange != null)
                DataChange(this, new EventArgs());
        }

        public event EditRequestEventHandler EditRequest;

        /// <summary>
        /// Raises EditRequest only when a handler is attached.
        /// </summary>
        public void OnEditRequest()
        {
            if (EditRequest != null)
                EditRequest();
        }

        #endregion
    }
}
