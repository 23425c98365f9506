/*
 * Builds a report table of priorities keyed by ID, with one string column per supported language.
 * Each language column is named by the language's integer value. Load reads the Priority table of
 * the source. In multi-language mode each source row fills its language's column in the row for
 * its ID. Otherwise only rows in the local language are loaded.
 */
using System;
using System.Collections;
using System.Data;
using System.ComponentModel;
using AlleVia.SMAP.Base;
namespace AlleVia.SMAP.Document
{
    public class PriorityReport : TableReport_NEW
    {
        protected bool m_Multi;
        public PriorityReport(IContainer components) : this()
        {
            components.Add(this);
        }
        public PriorityReport() : base()
        {

        }
        [Category("SMAP"), DefaultValue(false)]
        public bool MultiLang
        {
            get
            {
                return m_Multi;
            }
            set
            {
                m_Multi = value;
            }
        }

        /// <summary>
        /// The table is rebuilt from Settings.SupportedLanguages each time. Languages added later
        /// need InitTable to run again before they get a column.
        /// </summary>
        protected override void InitTable()
        {
            mDT = new DataTable();
            DataColumn col = null;
            //id
            col = new DataColumn("ID", typeof(int));
            col.Caption = "No. ";
            col.DataType = typeof(int);
            mDT.Columns.Add(col);
            //HZ
            col = new DataColumn("HZ");
            col.Caption = "No. ";
            col.DataType = typeof(bool);
            mDT.Columns.Add(col);
            //languages
            foreach (AlleVia.Common.Language lang in (ArrayList)Settings.SupportedLanguages)
            {
                col = new DataColumn(Convert.ToInt32(lang).ToString(), typeof(string));
                col.Caption = LocalLRS.LangToSymbol(lang);
                col.DataType = typeof(string);
                mDT.Columns.Add(col);
            }

            // ID is the primary key so that Load can use Rows.Find to merge several source rows
            // into one table row.
            mDT.Constraints.Add("prim", mDT.Columns["ID"], true);
        }
        
        /// <summary>
        /// Accepts a PriorityHolder, while Load reads its Data as a dsPrior.
        /// </summary>
        protected override bool IsDataSourceTypeSupported(object Ds)
        {
            return typeof(PriorityHolder).IsInstanceOfType(Ds);
        }

        protected override void Load()
        {
            DataRow r = null;
            // BeginLoadData suspends constraints and notifications during the fill. Clear drops
            // the rows of any earlier load.
            mDT.BeginLoadData();
            mDT.Clear();
            foreach (dsPrior.PriorityRow n in ((dsPrior)DataSource.Data).Priority)
            {
                // Example in multi mode: source rows (ID 5, lang 1, "A") and (ID 5, lang 2, "B")
                // give one row with "1" = "A" and "2" = "B".
                r = mDT.Rows.Find(n.ID);
                if (r == null)
                {
                    if (m_Multi)
                    {
                        r = mDT.NewRow();
                        r["ID"] = n.ID;
                        r[n.ID_Lang.ToString()] = n.Priority;
                        mDT.Rows.Add(r);
                    }
                    else
                    {
                        // In single mode, rows of other languages are ignored. For a repeated
                        // local-language ID, only the first row is kept.
                        if (n.ID_Lang == Convert.ToInt32(LocalLRS.Lang))
                        {
                            r = mDT.NewRow();
                            r["ID"] = n.ID;
                            r[Convert.ToInt32(LocalLRS.Lang).ToString()] = n.Priority;
                            mDT.Rows.Add(r);
                        }
                    }
                }
                else
                {
                    if (m_Multi)
                        r[n.ID_Lang.ToString()] = n.Priority;
                }
            }
            mDT.EndLoadData();

        }
    }
}
