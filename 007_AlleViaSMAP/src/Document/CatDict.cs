/*
 * Keeps an in-memory dictionary of categories keyed by their ID as a string. It is filled from the
 * database by DBCat.ProcessFilter, using a DBFilter plus a version filter string built from the
 * wizard settings. Loading goes through onFilterChanged, which also runs whenever the filter's
 * AfterUpdate fires. The first load subscribes to DBCat's static add and delete events, so later
 * database changes are merged in and announced by DataChange. Categories created by getNew report
 * ID changes, and the dictionary re-keys them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using DB = AlleVia.SMAP.Base.DB;
using AlleVia.Common;

namespace AlleVia.SMAP.Document
{
    /**
     * <summary>
     * Dictionary of categories
     * </summary>
     */
    public class CatDict : Component, I_CatArray, IEnumerable<I_Category>, I_Reportable_NEW, I_Filtrable
    {
        /// <summary>
        /// Wraps the Hashtable's dictionary enumerator and hands out values only; the Hashtable's
        /// rule applies, so adding or deleting categories while enumerating, for example through a
        /// database event, makes MoveNext throw.
        /// </summary>
        public class CatDictEnumerator : IEnumerator<I_Category>
        {
            CatDict owner;
            IDictionaryEnumerator ve;
            readonly int index = -1;

            public CatDictEnumerator(CatDict aowner)
            {
                owner = aowner;
                ve = owner.CatByID.GetEnumerator();
            }


            #region IEnumerator<I_Category> Members

            public object Current
            {
                get { return ve.Value; }
            }

            public bool MoveNext()
            {
                return ve.MoveNext();
            }

            public void Reset()
            {
                ve.Reset();
            }

            #endregion

            #region IDisposable Members

            I_Category IEnumerator<I_Category>.Current
            {
                get { return ve.Value as I_Category; }
            }

            /// <summary>
            /// Drops the references only, so the enumerator cannot be used afterwards.
            /// </summary>
            public void Dispose()
            {
                this.owner = null;
                this.ve = null;
            }

            #endregion
        }

        /// <summary>
        /// The key is the ID converted with ToString, so every lookup must convert the same way or
        /// it will miss.
        /// </summary>
        protected Hashtable CatByID;
        protected bool DBLoaded;
        public string HRT;
        public string IR;

        /// <summary>
        /// Creates and initializes Hashtable with CATID's as a Key
        /// </summary>
        public CatDict() : base()
        {
            this.CatByID = new Hashtable();
            m_FLoaded = false;
        }
        /// <summary>
        /// Detaches from the static DBCat events bound by BindEvents; while attached, those events
        /// keep this instance referenced.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            DB.DBCat.CategoryAdded -= new DB.DBCat.CategoryAddedEventHandler(onDataChangeAdd);
            DB.DBCat.CategoryDeleted -= new DB.DBCat.CategoryDeletedEventHandler(onDataChangeDel);
            DB.DBCat.CategoriesDeleted -= new DB.DBCat.CategoriesDeletedEventHandler(onDataChangeDelM);           
        }

        /// <summary>
        /// Runs after a category's ID changed, while it is still stored under old_id: it is taken
        /// out and re-added, and Add reads value.ID, which is now the new ID.
        /// </summary>
        private void on_CatIdChanged(int old_id)
        {
            if (this.CatByID.Contains(old_id.ToString()))
            {
                I_Category src = this[old_id];
                this.Delete(old_id);
                this.Add(src);
            }
        }
        #region I_CatArray Members
        /// <summary>
        /// Hashtable.Add throws ArgumentException if a category with the same ID is already stored.
        /// </summary>
        public void Add(I_Category value)
        {
            this.CatByID.Add(value.ID.ToString(), value);
        }

        public void Clear()
        {
            this.CatByID.Clear();
        }

        public bool Contains(int id)
        {
            return this.CatByID.Contains(id.ToString());
        }

        public void Delete(int id)
        {
            this.CatByID.Remove(id.ToString());
        }

        /// <summary>
        /// Subscribing here is what lets on_CatIdChanged re-key categories created through this
        /// method.
        /// </summary>
        public I_Category getNew()
        {
            Category ret = new Category();
            ret.Id_Changed += new Category.Id_ChangedEventHandler(on_CatIdChanged);
            return ret;
        }
      
        /// <summary>
        /// Returns null when no category has that ID.
        /// </summary>
        [Browsable(false)]
        public I_Category this[int id]
        {
            get { return (I_Category)this.CatByID[id.ToString()]; }
        }
        #endregion
        #region ParamterClass
		/// <summary>
		/// Parameter. Je -li nastaveno na true, bere se v uvahu mod verzovani, ktery je nastaven v pracovnim wizardu
		/// </summary>
        [Category("SMAP"), Description("Pouzit nastaveni schovavani kategorii z Wizarda")]
        [DefaultValue(false)]
        public bool UseWizardSettings
        {
            get 
            {
                return mUseWizardSettings;
            }
            set 
            { 
                mUseWizardSettings = value; 
            }
        }

		/// <summary>
		/// Parametr, kdyz je true, tak se nahravaji pocty dokumentu v jednotlivych kategoriich
		/// </summary>
		[Category("SMAP")]
		[DefaultValue(false)]
		[Description("Jsou-li nahravany i pocty dokumentu v jednotlivych kategoriich")]
		public bool LoadDocCounts
		{
			get { return mLoadDocCounts; }
			set { mLoadDocCounts = value; }
		}
        
        #endregion
        protected bool mUseWizardSettings;
		protected bool mLoadDocCounts;

        /// <summary>
        /// Copies all values into a new ArrayList on each call, so idx follows the Hashtable's
        /// unspecified order and each call costs the whole count; idx outside 0 to Count-1 throws.
        /// </summary>
        [Browsable(false)]
        public Category Value(int idx)
        {
            return (Category)new System.Collections.ArrayList(this.CatByID.Values)[idx];
        }

        [Browsable(false)]
        public int Count
        {
            get
            {
                return this.CatByID.Count;
            }
        }
        [Browsable(false)]
        public object Data
        {
            // Exposes the Hashtable's live values collection, which changes with later loads and
            // events.
            get { return this.CatByID.Values; }
        }

        public event System.EventHandler DataChange;
        
        /// <summary>
        /// Ignores categories already present, so a repeated event neither throws nor raises
        /// DataChange.
        /// </summary>
        protected void onDataChangeAdd(I_Category cat)
        {
            if (!this.CatByID.Contains(cat.ID.ToString()))
            {
                this.Add(cat);
                m_FLoaded = true;
                if (this.DataChange != null)
                {
                    this.DataChange(this, new System.EventArgs());
                }
            }
        }

        protected void onDataChangeDel(int id)
        {
            if (this.CatByID.Contains(id.ToString()))
            {
                this.Delete(id);
                m_FLoaded = true;
                if (this.DataChange != null)
                {
                    this.DataChange(this, new System.EventArgs());
                }
            }
        }

        /// <summary>
        /// Unlike onDataChangeDel, this raises DataChange even when none of the IDs was present,
        /// and it leaves m_FLoaded unchanged.
        /// </summary>
        protected void onDataChangeDelM(int[] id)
        {
            for (int i = 0; i <= id.Length - 1; i++)
            {
                if (this.CatByID.Contains(id[i].ToString()))
                {
                    this.Delete(id[i]);
                }
            }
            if (this.DataChange != null)
            {
                this.DataChange(this, new System.EventArgs());
            }
        }
        #region Filtering

        private DBFilter m_Filter;
        protected bool m_FLoaded;
        AlleVia.Common.Language m_LoadedLang;

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DBFilter Filter
        {
            // Created lazily and hooked to onFilterChanged, so every AfterUpdate on the filter
            // reloads the dictionary.
            get
            {
                if (m_Filter == null)
                {
                    m_Filter = new DBFilter();
                    this.m_Filter.AfterUpdate += new DBFilter.AfterUpdateEventHandler(onFilterChanged);
                }
                return m_Filter;
            }
            // The new filter must be non-null, since its AfterUpdate is subscribed at once.
            set
            {
                if (m_Filter != null)
                {
                    this.m_Filter.AfterUpdate -= new DBFilter.AfterUpdateEventHandler(onFilterChanged);
                }
                m_Filter = null;
                m_Filter = value;
                this.m_Filter.AfterUpdate += new DBFilter.AfterUpdateEventHandler(onFilterChanged);
            }
        }

        /// <summary>
        /// Reloads in the current LocalLRS language and records it, which onFilterChanged alone
        /// does not do.
        /// </summary>
        public void DB_Load()
        {
            this.onFilterChanged();
            m_LoadedLang = LocalLRS.Lang;
        }

        void I_Filtrable.DB_LoadWithFilter()
        {
            this.DB_Load();
        }
        [Browsable(false)]
        public AlleVia.Common.Language LoadedLang
        {
            get { return m_LoadedLang; }
        }

        /// <summary>
        /// Loads Dictionary of categories
        /// </summary>
        public void DB_Load(AlleVia.Common.Language lngDisplay)
        {
            // This overload leaves Filter's version clauses as they are and does not bind the
            // database events, yet marks the dictionary loaded.
            this.Clear();          
            DB.DBCat.ProcessFilter(this.Filter, this, lngDisplay, ReturnVerFilter());
            m_FLoaded = true;
            m_LoadedLang = lngDisplay;
            if (this.DataChange != null)
            {
                this.DataChange(this, new System.EventArgs());
            }
        }

        /// <summary>
        /// Builds the extra version condition passed to ProcessFilter. Highest-version mode gives
        /// "lastver=1". InFilter mode gives "version " followed by the sign and the integer form of
        /// the version; for example, sign "&gt;=" and ToInteger 3 give "version &gt;=3". Any other
        /// case, or any exception while reading the settings, gives an empty string.
        /// </summary>
        protected string ReturnVerFilter()
        {
            if (this.UseHighestV) { return "lastver=1"; }

			if (this.UseWizardSettings)
			{
				try
				{
					if (Settings.DisplayVersionMode == Settings.EDisplayVersionMode.InFilter)
					{
						string sql = "version " + Settings.VersionSign;
						int ver = (new SmapVersion(Settings.VersionToDisplay)).ToInteger();
						return sql + ver.ToString();
					}
				}
				catch (Exception)
				{
					return "";
				}
			}
			return "";
        }

        public void onFilterChanged()
        {
            // Database events are bound only before the first load; Refresh clears the flag, and
            // BindEvents removes the handlers first, so they stay bound once.
            if (!m_FLoaded)
            {
                this.BindEvents();
            }
            this.Clear();

            // UseHighestV and the InFilter check read the same DisplayVersionMode, so at most one
            // of the two blocks replaces CatFilter with its single clause.
            if (UseHighestV)
            {
                Filter.CatFilter.Clear();
                CatDNFTerm t = new CatDNFTerm();
                t.Add(new CatLastVerClause(Comparation.C_EQUAL, "1"));
                this.Filter.CatFilter.Add(t);
            }

			if (this.UseWizardSettings)
			{
				// The exception is dropped; one raised after Clear leaves CatFilter empty, and the
				// load still goes ahead.
				try
				{
					if (Settings.DisplayVersionMode == Settings.EDisplayVersionMode.InFilter)
					{
						Filter.CatFilter.Clear();
						CatDNFTerm t = new CatDNFTerm();
						t.Add(new CatVerClause(ComparationClass.FromString(Settings.VersionSign), new SmapVersion(Settings.VersionToDisplay)));
						this.Filter.CatFilter.Add(t);
					}
				}
				catch (Exception)
				{
				}
			}
            
            // Loads in LocalLRS.Lang, but m_LoadedLang is updated only by the DB_Load methods.
            DB.DBCat.ProcessFilter(Filter, this, LocalLRS.Lang, ReturnVerFilter());
            m_FLoaded = true;
            if (this.DataChange != null)
            {
                this.DataChange(this, new System.EventArgs());
            }
        }
        /// <summary>
        /// Clearing the flag makes onFilterChanged rebind the database events before reloading.
        /// </summary>
        public void Refresh()
        {
            m_FLoaded = false;
            this.onFilterChanged();
        }

        /// <summary>
        /// True only when wizard settings are used and the mode is HighestVersion.
        /// </summary>
        private bool UseHighestV
        {
            get
            {
                return this.UseWizardSettings && Settings.DisplayVersionMode == Settings.EDisplayVersionMode.HighestVersion;
            }
        }

        /// <summary>
        /// Removing before adding keeps each handler subscribed once, however often this runs.
        /// </summary>
        private void BindEvents()
        {
            DB.DBCat.CategoryAdded -= new DB.DBCat.CategoryAddedEventHandler(onDataChangeAdd);
            DB.DBCat.CategoryDeleted -= new DB.DBCat.CategoryDeletedEventHandler(onDataChangeDel);
            DB.DBCat.CategoriesDeleted -= new DB.DBCat.CategoriesDeletedEventHandler(onDataChangeDelM);
            DB.DBCat.CategoryAdded += new DB.DBCat.CategoryAddedEventHandler(onDataChangeAdd);
            DB.DBCat.CategoryDeleted += new DB.DBCat.CategoryDeletedEventHandler(onDataChangeDel);
            DB.DBCat.CategoriesDeleted += new DB.DBCat.CategoriesDeletedEventHandler(onDataChangeDelM);
        }  



        #endregion       

        #region IEnumerable<I_Category> Members

        /// <summary>
        /// Both enumerators are CatDictEnumerator instances; the non-generic Current returns the
        /// stored object without a cast.
        /// </summary>
        IEnumerator<I_Category> IEnumerable<I_Category>.GetEnumerator()
        {
            return new CatDictEnumerator(this);
        }

        public IEnumerator GetEnumerator()
        {
            return new CatDictEnumerator(this);
        }

        #endregion
    }
}
