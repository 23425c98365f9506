/*
 * Holds the priority dataset read through DB.Administrative and lets callers get or set priority
 * text by ID and language. The dataset is reloaded, and DataChange raised, each time
 * Administrative raises NewDBInfo. The overloads without a language use LocalLRS.Lang.
 */
using System;
using System.ComponentModel;
using AlleVia.SMAP.Base;
using DB = AlleVia.SMAP.Base.DB;

namespace AlleVia.SMAP.Document
{
    public class PriorityHolder : Component, I_Reportable_NEW
    {
        public PriorityHolder()
        {
            // Hooks the reload to NewDBInfo; until Load has run, prs is null.
            DB.Administrative.NewDBInfo += Load;
        }

        public void Load()
        {
            prs = DB.Administrative.ReadPriority();
            onDataChanged();
        }

        private dsPrior prs;
        /// <summary>
        /// Any failure, such as a missing ID/language row or a dataset not yet loaded, yields an
        /// empty string.
        /// </summary>
        public string GetPriorityStr(int id)
        {
            try
            {
                return prs.Priority.FindByIDID_Lang(id, Convert.ToInt32(LocalLRS.Lang)).Priority;
            }
            catch (Exception)
            {
                return "";
            }
        }

        /// <summary>
        /// Unlike the getter this throws if no row matches, and it changes only the in-memory
        /// dataset.
        /// </summary>
        public void SetPriorityStr(int id, string value)
        {
            prs.Priority.FindByIDID_Lang(id, Convert.ToInt32(LocalLRS.Lang)).Priority = value;
        }
        public string GetPriorityStr(int id, int id_lang)
        {
            try
            {
                return prs.Priority.FindByIDID_Lang(id, Convert.ToInt32(id_lang)).Priority;
            }
            catch (Exception)
            {
                return "";
            }
        }

        public void SetPriorityStr(int id, int id_lang, string value)
        {
            prs.Priority.FindByIDID_Lang(id, Convert.ToInt32(id_lang)).Priority = value;
        }




        /// <summary>
        /// Exposes the whole priority dataset for reporting; it is null until Load has run.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public object Data
        {
            get
            {
                return prs;
            }
        }

        public event EventHandler DataChange;

        protected void onDataChanged()
        {
            if (DataChange != null)
                DataChange(this, new EventArgs());
        }
    }
}
