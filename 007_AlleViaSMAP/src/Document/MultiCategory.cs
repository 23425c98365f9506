/*
 * Holds categories loaded from the database by id, plus a list of their default values that is
 * created on first use. Loading defaults queries the database with the ids of the loaded
 * categories and this document array, so categories must be loaded first. A filter change reloads
 * defaults only while categories exist.
 */
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace AlleVia.SMAP.Document
{
    public class MultiCategory : STDDocArray, I_CategoryBase
    {
        protected ValueList m_DefArray;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public I_CatArray Categories
        {
            get
            {
                return m_Cats;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public ValueList Defaults
        {
            get
            {
                // Created on first access so Defaults never returns null.
                if (m_DefArray is null)
                {
                    m_DefArray = new ValueList();
                }

                return m_DefArray;
            }
        }


        protected void Init()
        {
            Clear();
            m_Cats.Clear();
        }

        public void Reset()
        {
            Clear();
            // Init clears again and also empties the category dictionary.
            Init();
        }

        static MultiCategory()
        {
        }

        public MultiCategory() : base()
        {
        }


        protected CatDict m_Cats = new CatDict();


        public void DB_Load_Cats(IEnumerable<int> Ids_Cat)
        {
            // Previous categories are dropped before loading.
            m_Cats.Clear();
            DBCat.LoadCats(Ids_Cat, (I_CatArray)m_Cats);
        }

        public void DB_Load_Defaults()
        {
            Defaults.Clear();
            DBCat.LoadCatsDefaults(((IEnumerable<I_Category>)Categories).Select(cat => cat.ID),
                                   Defaults,
                                   (I_SMAPDocArray)this);
        }

        public override void onFilterChanged()
        {
            // With no categories there are no ids to query, so the base handling is skipped too.
            if (m_Cats.Count > 0)
            {
                base.onFilterChanged();
                DB_Load_Defaults();
            }
        }

    }

}
